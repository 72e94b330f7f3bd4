/*
 * Lays out rings around a rectangular column whose top is cut by a straight edge, EdgeX, adding
 * extra elements when the column is a blade column. Inner rings come from CreateRingOnColumn;
 * every later ring goes through CreateRing. CreateRing uses the side builders overridden here for
 * middle rings and the base builders for the outermost ring. The side builders run in order Left,
 * Bottom, Right on the shared arrangement.Elements, and each sorts the list at the end. Bottom and
 * Right take their starting element from the end of that sorted list. When the edge is tilted,
 * elements beyond EdgeX are then deleted.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SOLRITO.Contracts;
using SellaVia.Math;
using System;
using System.Linq;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals : ArrangementStrategy_RectangularEdge
    {
        public ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// Ring order, traced: RingCount 4 gives rings 1 and 2 on the column, then CreateRing for 3
        /// and 4. RingCount 2 gives ring 1 on the column and CreateRing for 2. RingCount 1 gives
        /// only ring 1.
        /// </summary>
        protected override void BuildArrangements_TopEdge(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            int startRing = (arrangementModel.RingCount > 2) ? 2 : 1;
            for (int i = 1; i <= startRing; i++) CreateRingOnColumn(arrangementModel, arrangement, i);

            for (int i = startRing + 1; i <= arrangementModel.RingCount; i++) CreateRing(arrangementModel, arrangement, i);

            // Trimming runs once all rings exist, and only when the edge is more than 0.1 off
            // level in either direction.
            if (Math.Abs(arrangementModel.GeometryModel.EdgeX.Angle) > 0.1)
            {
                DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            }
        }


        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // For example, ring 3 gets (0.3 + 0.5*2) dm = 1.3 dm. This value reaches the side
            // builders as distanceToColumn.
            double distance = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;

            double tangentialDistance;
            // Rings 2 and 3 have their own spacing factors; any other number uses Ring4n. This
            // value reaches the side builders as st.
            switch (ringNumber)
            {
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm;
                    break;
            }

            IMotionCorridors<IHDBZPosition> motionCorridors = motionCorridorStrategy.CreateMotionCorridors(geometryModel, ringNumber);

            // Only the outermost ring, where ringNumber equals RingCount, uses the base side
            // builders; earlier rings get the blade-aware builders below. The calls stay in order
            // Left, Bottom, Right because Bottom and Right take their first fill element from what
            // the earlier call left in the list.
            if (ringNumber < arrangementModel.RingCount) 
            {
                CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
                CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
                CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
            }          
            else
            { 
                base.CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
                base.CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
                base.CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistance, distance, motionCorridors);
            }


        }

        /// <summary>
        /// Builds the left side: the element where the left line meets the edge, the bottom-left
        /// diagonal, and fill between them. For a blade column, two extra elements split the fill
        /// into an upper run and a lower run.
        /// </summary>
        protected override void CreateElements_Left(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
                                        double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;

            // These points only fix the vertical line x = -(W/2 + d). The crossing with EdgeX lies
            // above endPosition whenever EdgeX.r is nonzero.
            Vector2D startPosition = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), 0);
            Vector2D endPosition = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), geometryModel.ColumnBounds.Height / 2);


            double offsetEdgeY = geometryModel.ColumnBounds.Height / 2;
            Vector2D edgeY1 = new Vector2D(0, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            Vector2D edgeY2 = new Vector2D(100, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            edgeY2.RotateAt(geometryModel.EdgeX.Angle, edgeY1);

            IHDBZPosition product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            // delta is taken from the unrotated product. It pulls the element down from the edge,
            // or right along the bottom in the fallback.
            double delta = DistanceFirstElementFromEdge(product, geometryModel.EdgeX, geometryModel.dm);
            product.Rotate(180 + geometryModel.EdgeX.Angle);
            

            Vector2D intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(0, -delta);
            // This fallback applies when the tilted edge meets the left line below the ring bottom
            // y = -H/2 - d. The element then goes to the edge's crossing with the bottom line.
            if (intersection.Y < -geometryModel.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(+(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) + new Vector2D(delta, 0);
            }
            product.Translate(intersection.X, intersection.Y);

            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            // The bottom-left diagonal is turned 225, between the left's 180 and the bottom's 270.
            // It is kept in productCorner so that it can end the lower fill run.
            intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
            IHDBZPosition productCorner = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            productCorner.Rotate(225);
            productCorner.Translate(intersection.X, intersection.Y);
            productCorner.MotionCorridors = motionCorridors;
            productCorner.RingNumber = ringNumber;
            arrangement.Elements.Add(productCorner);




            if (geometryModel.bIsBladeColumn)
            {
                IColumnRectangleModel model;
                if (geometryModel is IColumnRectangleModel) model = (IColumnRectangleModel)geometryModel;
                else model = (geometryModel as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                // The blade elements sit deltaY in from the column's top and bottom on the left
                // line. With H = 100 and deltaY = 15, they land at y = 35 and y = -35.
                double deltaY = DeltaYBladeColumn(geometryModel);

                intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 -
                            distanceToColumn, geometryModel.ColumnBounds.Height / 2
                            - deltaY);
                IHDBZPosition product1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                product1.Rotate(180);
                product1.Translate(intersection.X, intersection.Y);
                product1.MotionCorridors = motionCorridors;
                product1.RingNumber = ringNumber;
                arrangement.Elements.Add(product1);

                // This call fills only from the edge element down to the upper blade element. The
                // second call fills from the lower blade element to the corner, so nothing is
                // added between the two blade elements.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180,
                                        motionCorridors, ringNumber, geometryModel.dm, product, product1);

                intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 -
                            distanceToColumn, -geometryModel.ColumnBounds.Height / 2
                            + deltaY);
                product1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                product1.Rotate(180);
                product1.Translate(intersection.X, intersection.Y);
                product1.MotionCorridors = motionCorridors;
                product1.RingNumber = ringNumber;
                arrangement.Elements.Add(product1);

                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180,
                                        motionCorridors, ringNumber, geometryModel.dm, product1, productCorner);
            }
            else
            {
                // For a non-blade column, the whole side is filled in one call with no explicit
                // end elements.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180,
                                        motionCorridors, ringNumber,
                                        geometryModel.dm);
            }

            // This sort decides which element is last in the list, and CreateElements_Bottom takes
            // that element as its start.
            arrangement.Elements.Sort();
        }
        /// <summary>
        /// Builds the bottom: the bottom-right diagonal, plus fill from whatever the left side left
        /// last in the list. For a blade column it adds elements deltaX in from each column corner,
        /// fills outward from them, and may add one more element in each inner gap.
        /// </summary>
        protected override void CreateElements_Bottom(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
                                        double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;


            // This reads the list as sorted by CreateElements_Left, so Left must run first. On an
            // empty list, Last() throws InvalidOperationException.
            IHDBZPosition position3 = arrangement.Elements.Last();

            Vector2D position4 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
            IHDBZPosition position5 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            position5.Rotate(315);
            position5.Translate(position4.X, position4.Y);
            position5.MotionCorridors = motionCorridors;
            position5.RingNumber = ringNumber;
            arrangement.Elements.Add(position5);


            if (geometryModel.aIsBladeColumn)
            {
                // The blade elements sit on the bottom line at x = -W/2 + deltaX and x = W/2 -
                // deltaX. Each is turned 270 like the rest of the bottom.
                double deltaX = DeltaXBladeColumn(geometryModel);

                // Left Blade Product
                Vector2D intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 + deltaX,
                                                        -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));
                IHDBZPosition position15 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                position15.Rotate(270);
                position15.Translate(intersection.X, intersection.Y);
                position15.MotionCorridors = motionCorridors;
                position15.RingNumber = ringNumber;
                arrangement.Elements.Add(position15);

                // This call fills from position3 to the left blade element. A later call fills
                // from the right blade element to the diagonal, and neither fills between the two
                // blade elements.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270,
                                        motionCorridors, ringNumber, geometryModel.dm, position3, position15);

                // Right Blade Product
                intersection = new Vector2D(geometryModel.ColumnBounds.Width / 2 - deltaX,
                                                        -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));
                position15 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                position15.Rotate(270);
                position15.Translate(intersection.X, intersection.Y);
                position15.MotionCorridors = motionCorridors;
                position15.RingNumber = ringNumber;
                arrangement.Elements.Add(position15);

                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270,
                                        motionCorridors, ringNumber, geometryModel.dm, position15, position5);
 
                // Extra elements are added only when x1 / 2 - deltaX exceeds the ring 1 spacing
                // (TangentialDistanceFactor_Ring1 * dm) by more than 0.001, so an exact tie adds
                // none.
                double x1 = this.x1(geometryModel);
                if (x1 / 2 - deltaX > arrangementModel.TangentialDistanceFactor_Ring1 * geometryModel.dm + 0.001)
                {
                    // Each extra element sits halfway from its blade element toward x = ±(W/2 -
                    // x1/2). For example, W = 100, deltaX = 10 and x1 = 60 give a gap of 20 and
                    // place the elements at x = -30 and x = 30.
                    intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 + deltaX + (x1 / 2 - deltaX)/2,
                                                        -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));
                    position15 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                    position15.Rotate(270);
                    position15.Translate(intersection.X, intersection.Y);
                    position15.MotionCorridors = motionCorridors;
                    position15.RingNumber = ringNumber;
                    arrangement.Elements.Add(position15);

                    intersection = new Vector2D(geometryModel.ColumnBounds.Width / 2 - deltaX - (x1 / 2 - deltaX)/2,
                                                        -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));
                    position15 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                    position15.Rotate(270);
                    position15.Translate(intersection.X, intersection.Y);
                    position15.MotionCorridors = motionCorridors;
                    position15.RingNumber = ringNumber;
                    arrangement.Elements.Add(position15);
                }
            }
            else
            {
                // For a non-blade column, the bottom is filled in one call.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270,
                                        motionCorridors, ringNumber,
                                        geometryModel.dm);
            }

            arrangement.Elements.Sort();
        }
        /// <summary>
        /// Builds the right side: the element where the right line meets EdgeX, then fill from the
        /// end of this ring's elements. For a blade column, two blade elements split that fill into
        /// a lower run and an upper run.
        /// </summary>
        protected override void CreateElements_Right(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
                                        double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        { 
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // This takes the last element of this ring in the order set by CreateElements_Bottom's
            // Sort. Filtering by ring skips elements of other rings in the shared list.
            IHDBZPosition position3 = arrangement.Elements.Where(n => n.RingNumber == ringNumber).Last();

            Vector2D startPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, 0);
            Vector2D endPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, geometryModel.ColumnBounds.Height / 2);


            double offsetEdgeY = geometryModel.ColumnBounds.Height / 2;
            Vector2D edgeY1 = new Vector2D(0, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            Vector2D edgeY2 = new Vector2D(100, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            edgeY2.RotateAt(geometryModel.EdgeX.Angle, edgeY1);


            IHDBZPosition product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            // This first product only supplies delta; a new one is created below for placement.
            double delta = DistanceFirstElementFromEdge(product, geometryModel.EdgeX, geometryModel.dm);

            Vector2D intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(0, -delta);
            // The fallback mirrors the left side but moves the bottom-line crossing left by delta.
            if (intersection.Y < -geometryModel.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(+(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) - new Vector2D(delta, 0);
            }

            product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            product.Rotate(0 + geometryModel.EdgeX.Angle);
            product.Translate(intersection.X, intersection.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            if (geometryModel.bIsBladeColumn)
            {
                IColumnRectangleModel model;

                if (geometryModel is IColumnRectangleModel)
                {
                    model = (IColumnRectangleModel)geometryModel;
                }
                else
                {
                    model = (geometryModel as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                }
                

                // The blade elements sit on the right line at y = -H/2 + deltaH and y = H/2 -
                // deltaH. They are left unrotated, matching the 0 orientation passed for this
                // side.
                double deltaH = DeltaYBladeColumn(geometryModel);
                
                intersection = new Vector2D(geometryModel.ColumnBounds.Width / 2
                            + distanceToColumn, -geometryModel.ColumnBounds.Height / 2
                            + deltaH);
                IHDBZPosition product1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                product1.Translate(intersection.X, intersection.Y);
                product1.MotionCorridors = motionCorridors;
                product1.RingNumber = ringNumber;
                arrangement.Elements.Add(product1);

                // The lower run goes from position3 to the lower blade element, and the upper run
                // from the upper blade element to the edge element. The span between the blade
                // elements gets no fill.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0,
                                        motionCorridors, ringNumber, geometryModel.dm, position3, product1);

                intersection = new Vector2D(geometryModel.ColumnBounds.Width / 2
                            + distanceToColumn, geometryModel.ColumnBounds.Height / 2
                            - deltaH);
                product1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                product1.Translate(intersection.X, intersection.Y);
                product1.MotionCorridors = motionCorridors;
                product1.RingNumber = ringNumber;
                arrangement.Elements.Add(product1);

                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0,
                                        motionCorridors, ringNumber, geometryModel.dm, product1, product);
            }
            else
            {
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, 
                                        motionCorridors, ringNumber,
                                        geometryModel.dm);
            }

            arrangement.Elements.Sort();
        }
    }
}
