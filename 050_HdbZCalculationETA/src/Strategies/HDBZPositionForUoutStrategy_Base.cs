using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;
using System;
using System.Drawing;


namespace HdbZ.Calculation.ETA.Strategies
{
    internal abstract class HDBZPositionForUoutStrategy_Base
    {
        public HDBZPositionForUoutStrategy_Base()
        {
        }


        #region Abstrakte Methoden

        public abstract void CreateHDBZPositions(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn);

        #endregion

        #region Methoden protected

        /// <summary>
        /// Zwischen den beiden zuletzt hinzugefügten Positionen werden Zwischenelemente angeordnet.
        /// Der Abstand hängt vom Abstand "distanceToColumn" zur Stütze ab (1,25 dm bis 2 dm).
        /// Anzahl der Zwischenelemente berechnet.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="hdbzName"></param>
        /// <param name="angle"></param>
        /// <param name="dm"></param>
        /// <param name="distanceToColumn"></param>
        protected void AddIntermediateElements(PerimeterModel_HDBZ_ua model, string hdbzName, double angle, double dm, double distanceToColumn)
        {
            // Number of elements fitting between the column and the given distance, e.g.
            // distanceToColumn = 2.3 dm gives (2.3 − 0.3) / 0.5 + 1 = 5, so the spacing becomes 2
            // dm.
            int anz = MathPlus.Round<int>((distanceToColumn - 0.3 * dm) / (0.5 * dm)) + 1;

            double distance;

            switch (anz)
            {
                case 1:
                case 2:
                    // The range passed in uses the dm argument, but the spacing uses model.dm.
                    distance = 1.25 * model.dm;
                    break;
                case 3:
                    distance = 1.75 * model.dm;
                    break;
                default:
                    distance = 2 * model.dm;
                    break;
            }

            // Needs at least two positions in the list; the new elements go between the
            // second-to-last and the last one.
            IHDBZPosition pos1 = model.hDBZPositions[model.hDBZPositions.Count - 2];

            Vector2D vektor = model.hDBZPositions[model.hDBZPositions.Count - 1].InsertPoint - pos1.InsertPoint;
            double x = vektor.Length;
            // (x + 0.1) -> wenn die Länge x == anz * distance
            int anz1 = (int)Math.Truncate((x + 0.1) / distance);
            // Spreads the elements evenly: with x = 500 and 4 elements the step is 500 / 5 = 100.
            double dist2 = x / (anz1 + 1);
            vektor.Normalize();
            vektor *= dist2;

            Vector2D pos = pos1.InsertPoint;
            for (int i = 0; i < anz1; i++)
            {
                IHDBZPosition po = ProductFactory.CreateHdbZPosition(hdbzName, dm);
                po.Rotate(angle);
                Vector2D lateralPoint = pos + vektor;
                po.Translate(lateralPoint.X, lateralPoint.Y);
                // Inserting before the last element keeps it at the end, so the next element is
                // placed from the one just added.
                model.hDBZPositions.Insert(model.hDBZPositions.Count - 1, po);
                pos = po.InsertPoint;
            }
        }

        /// <summary>
        /// Bei Rundstützen oder schiefen Stützenseiten sind die Positionen der Hammerkopfbügel
        /// senkrecht zum Rand mittels der Schnittpunktermittlung der Geraden erstellt worden.
        /// Hierbei kann es zu vielen Positionen kommen, welche sich außerhalb des Perimeters befinden.
        /// Diese werden hier herausgeschnitten.
        /// </summary>
        protected void DeleteElementsOutside_EdgeX(PerimeterModel_HDBZ_ua model)
        {
            RectangleF rect = model.ColumnBounds;

            double height = rect.Height / 2;

            // The line runs parallel to the column side at half the column height plus |r|, then
            // is turned by the edge angle about p1, so it follows a sloped slab edge.
            Vector2D p1 = new Vector2D(0, height + System.Math.Abs(model.EdgeX.r));
            // Es sollte auch nicht schief sein
            Vector2D p2 = new Vector2D(100, height + System.Math.Abs(model.EdgeX.r));
            p2.RotateAt(model.EdgeX.Angle, p1);


            //Zu kontrolierenden Positionen ermittelt, die außerhalb des Perimeters liegen
            var itemsToProof = new System.Collections.Generic.List<IHDBZPosition>();
            foreach (IHDBZPosition pos in model.hDBZPositions)
            {
                foreach (Vector2D v in pos.BoundsContur)
                {
                    // An element is removed as soon as any one point of its outline lies off the
                    // right side of the edge line.
                    if (!VectorGeo.IsPointOnRightSide(p1, p2, v))
                    {
                        itemsToProof.Add(pos);
                        break;
                    }
                }
            }

            //Positionen löschen
            foreach (IHDBZPosition pos in itemsToProof)
            {
                model.hDBZPositions.Remove(pos);
            }
        }

        /// <summary>
        /// Bei Rundstützen oder schiefen Stützenseiten sind die Positionen der Hammerkopfbügel
        /// senkrecht zum Rand mittels der Schnittpunktermittlung der Geraden erstellt worden.
        /// Hierbei kann es zu vielen Positionen kommen, welche sich außerhalb des Perimeters befinden.
        /// Diese werden hier herausgeschnitten.
        /// </summary>
        protected void DeleteElementsOutside_EdgeY(PerimeterModel_HDBZ_ua model)
        {
            RectangleF rect = model.ColumnBounds;

            double width = rect.Width / 2;

            // The same check as for EdgeX, applied to the vertical edge on the left at minus (half
            // width + |r|).
            Vector2D p1 = new Vector2D(-(width + System.Math.Abs(model.EdgeY.r)), 0);
            // Es sollte auch nicht schief sein
            Vector2D p2 = new Vector2D(-(width + System.Math.Abs(model.EdgeY.r)), 100);
            p2.RotateAt(model.EdgeY.Angle, p1);


            //Zu kontrolierenden Positionen ermittelt, die außerhalb des Perimeters liegen
            var itemsToProof = new System.Collections.Generic.List<IHDBZPosition>();
            foreach (IHDBZPosition pos in model.hDBZPositions)
            {
                foreach (Vector2D v in pos.BoundsContur)
                {
                    if (!VectorGeo.IsPointOnRightSide(p1, p2, v))
                    {
                        itemsToProof.Add(pos);
                        break;
                    }
                }
            }

            //Positionen löschen
            foreach (IHDBZPosition pos in itemsToProof)
            {
                model.hDBZPositions.Remove(pos);
            }

        }


        #endregion


    }
}
