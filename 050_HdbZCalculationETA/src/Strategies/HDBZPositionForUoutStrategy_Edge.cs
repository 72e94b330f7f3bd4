/*
 * Places HDBZ positions around a rectangular column centred on the origin when exactly one edge
 * model is set. The layout is built only for an edge on the positive X side. The other three cases
 * reuse it: they temporarily move EdgeY into EdgeX and swap the column's width and height, build
 * that layout, then rotate every stored position about the origin. Positions are appended to
 * model.hDBZPositions and sorted once final coordinates exist; the base-class intermediate and
 * deletion steps run only for edges tilted more than 0.1.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;

namespace HdbZ.Calculation.ETA.Strategies
{
    internal class HDBZPositionForUoutStrategy_Edge : HDBZPositionForUoutStrategy_Base
    {
        public HDBZPositionForUoutStrategy_Edge()
        {

        }

        public override void CreateHDBZPositions(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            // A null model, or one whose EdgeType is not Edge, yields nothing. The branches below
            // need exactly one of EdgeX and EdgeY; with both or neither set, nothing is added or
            // sorted.
            if (model == null)
                return;
            if (model.EdgeType != EEdgeType.Edge)
                return;

            if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Positive)
            {
                CreateHDBZPositions_EdgeTop(hdbzName, model, distanceToColumn);
                // Sorting follows the helper, so for the bottom, left and right cases it orders
                // the already rotated positions.
                model.hDBZPositions.Sort();
                return;
            }

            if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Negative)
            {
                CreateHDBZPositions_EdgeBottom(hdbzName, model, distanceToColumn);
                model.hDBZPositions.Sort();
                return;
            }

            if (model.EdgeY != null && model.EdgeX == null && model.EdgeY.Direction == EMathDirection.Negative)
            {
                CreateHDBZPositions_EdgeLeft(hdbzName, model, distanceToColumn);
                model.hDBZPositions.Sort();
                return;
            }

            if (model.EdgeY != null && model.EdgeX == null && model.EdgeY.Direction == EMathDirection.Positive)
            {
                CreateHDBZPositions_EdgeRight(hdbzName, model, distanceToColumn);
                model.hDBZPositions.Sort();
                return;
            }
        }

        /// <summary>
        /// Two positions follow the edge line, one near each vertical side of an offset rectangle
        /// lying distanceToColumn outside the column. The rest sit at that rectangle's lower
        /// corners. Only the Width and Height of ColumnBounds are read.
        /// </summary>
        private void CreateHDBZPositions_EdgeTop(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            IHDBZPosition mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            // Each edge-following position is pulled back from the edge line by half the part's
            // height plus 50.
            double dLength = mate1.Bounds.Height / 2 + 50;
            mate1.Rotate(180 + model.EdgeX.Angle);

            // pt11–pt12 is the left side of the offset rectangle. pt21–pt22 is the edge line: a
            // horizontal segment |r| beyond the column's top face, turned by the edge angle about
            // pt21.
            Vector2D pt11 = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), 0);
            Vector2D pt12 = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), model.ColumnBounds.Height / 2);

            double rmin = model.ColumnBounds.Height / 2;

            Vector2D pt21 = new Vector2D(0, rmin + System.Math.Abs(model.EdgeX.r));
            Vector2D pt22 = new Vector2D(100, rmin + System.Math.Abs(model.EdgeX.r));
            pt22.RotateAt(model.EdgeX.Angle, pt21);
            // Example: W = H = 400, d = 50, |r| = 100, angle 0 and a part 100 high give the edge
            // line y = 300. It meets the left side at (-250, 300), which becomes (-250, 200) after
            // subtracting dLength = 100.
            Vector2D ptinterSection = VectorGeo.IntersectionLineLine(pt11, pt12, pt21, pt22) + new Vector2D(0, -dLength);
            // If a steep edge drops the point below the rectangle's bottom side, the edge line is
            // intersected with that bottom side instead, and the point is shifted dLength right,
            // toward the column.
            if (ptinterSection.Y < -model.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D p1 = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), -model.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D p2 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);

                ptinterSection = VectorGeo.IntersectionLineLine(p1, p2, pt21, pt22) + new Vector2D(dLength, 0);
            }

            mate1.Translate(ptinterSection.X, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            //2 links
            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            // Corner positions start half dm in from a lower corner. They are then moved along
            // their side by the insert-point-to-PerimeterPoint1 distance, measured after rotation
            // so it matches the final orientation.
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(180);
            mate1.Translate(ptinterSection.X, ptinterSection.Y + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);

            // Each intermediate call passes the orientation of the side being filled: 180 for the
            // left, 270 for the bottom and 0 for the right.
            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                AddIntermediateElements(model, hdbzName, 180, model.dm, distanceToColumn);
            }

            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(270);
            mate1.Translate(ptinterSection.X + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(270);
            mate1.Translate(ptinterSection.X - (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);


            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                AddIntermediateElements(model, hdbzName, 270, model.dm, distanceToColumn);
            }


            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Translate(ptinterSection.X, ptinterSection.Y + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);

            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(0 + model.EdgeX.Angle);
            Vector2D pt31 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, 0);
            // pt12 is reused as the second point of the right side; the edge line pt21–pt22 from
            // above is intersected again.
            pt12 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2);
            ptinterSection = VectorGeo.IntersectionLineLine(pt31, pt12, pt21, pt22) + new Vector2D(0, -dLength);
            if (ptinterSection.Y < -model.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D p1 = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), -model.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D p2 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);

                // Mirrors the left fallback, shifting dLength to the left, again toward the
                // column.
                ptinterSection = VectorGeo.IntersectionLineLine(p1, p2, pt21, pt22) - new Vector2D(dLength, 0);
            }


            mate1.Translate(ptinterSection.X, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);


            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                AddIntermediateElements(model, hdbzName, 0, model.dm, distanceToColumn);
            }

            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                DeleteElementsOutside_EdgeX(model);
            }


        }

        private void CreateHDBZPositions_EdgeBottom(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            CreateHDBZPositions_EdgeTop(hdbzName, model, distanceToColumn);

            // A half-turn about the origin, taking (x, y) to (-x, -y).
            System.Windows.Media.Matrix matrix = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);

            // Every entry in hDBZPositions is transformed, not only those just added, and Refresh
            // follows the matrix being applied to its insert point and direction.
            foreach (IHDBZPosition sss in model.hDBZPositions)
            {
                matrix.TransformVector2D(sss.InsertPoint);
                matrix.TransformVector2D((Vector2D)sss.Direction);
                sss.Refresh();
            }
        }

        private void CreateHDBZPositions_EdgeLeft(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            // The helper reads EdgeX and ColumnBounds, so the Y edge is moved into EdgeX and the
            // column's width and height are swapped before the layout is built.
            IEdgeModel edge = model.EdgeY;
            model.EdgeX = edge;
            model.EdgeY = null;

            System.Drawing.RectangleF bounds = new System.Drawing.RectangleF(-(float)model.ColumnBounds.Height / 2, -(float)model.ColumnBounds.Width / 2, (float)model.ColumnBounds.Height, (float)model.ColumnBounds.Width);
            System.Drawing.RectangleF boundsOld = model.ColumnBounds;
            model.ColumnBounds = bounds;

            CreateHDBZPositions_EdgeTop(hdbzName, model, distanceToColumn);

            // Edges and bounds are restored before rotating, so afterwards the model differs only
            // by the added positions.
            model.EdgeX = null;
            model.EdgeY = edge;
            model.ColumnBounds = boundsOld;

            System.Windows.Media.Matrix matrix = new System.Windows.Media.Matrix();
            matrix.Rotate(90);
            foreach (IHDBZPosition sss in model.hDBZPositions)
            {
                matrix.TransformVector2D(sss.InsertPoint);
                matrix.TransformVector2D((Vector2D)sss.Direction);
                sss.Refresh();
            }
        }

        private void CreateHDBZPositions_EdgeRight(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            IEdgeModel edge = model.EdgeY;
            model.EdgeX = edge;
            model.EdgeY = null;

            System.Drawing.RectangleF bounds = new System.Drawing.RectangleF(-(float)model.ColumnBounds.Height / 2, -(float)model.ColumnBounds.Width / 2, (float)model.ColumnBounds.Height, (float)model.ColumnBounds.Width);
            System.Drawing.RectangleF boundsOld = model.ColumnBounds;
            model.ColumnBounds = bounds;

            CreateHDBZPositions_EdgeTop(hdbzName, model, distanceToColumn);

            model.EdgeX = null;
            model.EdgeY = edge;
            model.ColumnBounds = boundsOld;

            System.Windows.Media.Matrix matrix = new System.Windows.Media.Matrix();
            matrix.Rotate(90);
            // Combining the half-turn with Rotate(90) gives a net 270-degree rotation, placing
            // this result opposite the left edge's.
            matrix = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0) * matrix;
            foreach (IHDBZPosition sss in model.hDBZPositions)
            {
                matrix.TransformVector2D(sss.InsertPoint);
                matrix.TransformVector2D((Vector2D)sss.Direction);
                sss.Refresh();
            }
        }
    }
}
