/*
 * Places eight HDBZ positions around a column centred on the origin, two on each side of a
 * rectangle lying distanceToColumn outside the column, with no edge geometry involved. Each
 * position is created by ProductFactory, rotated to face along its side, translated and appended
 * to model.hDBZPositions. Unlike the edge strategy, this does not sort the list.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;

namespace HdbZ.Calculation.ETA.Strategies
{
    internal class HDBZPositionForUoutStrategy_Internal : HDBZPositionForUoutStrategy_Base
    {
        public HDBZPositionForUoutStrategy_Internal()
        {

        }

        /// <summary>
        /// model is dereferenced without a null check. Orientations are 90 on the top side, 180 on
        /// the left, 270 on the bottom and 0 on the right.
        /// </summary>
        public override void CreateHDBZPositions(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            Vector2D ptinterSection;
            IHDBZPosition mate1;

            //1 rechts oben
            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm, model.ColumnBounds.Height / 2 + distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(90);
            // Each anchor sits half dm in from a corner. The part is then pushed toward the middle
            // of its side by the insert-point-to-PerimeterPoint1 distance, measured after
            // rotation. Example: W = 400, H = 300, d = 50 and dm = 20 give the anchor (240, 200),
            // whose X is then reduced by that distance.
            mate1.Translate(ptinterSection.X - (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            //2 links oben
            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm, model.ColumnBounds.Height / 2 + distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(90);
            mate1.Translate(ptinterSection.X + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            //3 links ganz oben
            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, model.ColumnBounds.Height / 2 + distanceToColumn - 0.5 * model.dm);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(180);
            mate1.Translate(ptinterSection.X, ptinterSection.Y - (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);

            //4 links unten
            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(180);
            mate1.Translate(ptinterSection.X, ptinterSection.Y + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);

            //5 links links unten
            ptinterSection = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(270);
            mate1.Translate(ptinterSection.X + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            //6 rechts unten
            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Rotate(270);
            mate1.Translate(ptinterSection.X - (mate1.PerimeterPoint1 - mate1.InsertPoint).Length, ptinterSection.Y);
            model.hDBZPositions.Add(mate1);

            //7 rechts rechts unten
            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            // Orientation 0 needs no Rotate call, so the right-side positions are only translated.
            mate1.Translate(ptinterSection.X, ptinterSection.Y + (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);

            //8 rechts rechts oben
            ptinterSection = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 + distanceToColumn - 0.5 * model.dm);
            mate1 = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);
            mate1.Translate(ptinterSection.X, ptinterSection.Y - (mate1.PerimeterPoint1 - mate1.InsertPoint).Length);
            model.hDBZPositions.Add(mate1);
        }
    }
}
