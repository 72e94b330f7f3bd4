using SOLRITO.Perimeter.Contracs;

using SellaVia.Math;

using HdbZ.Contracts;
using HdbZ.Project;


using System;

using System.Windows.Media;

namespace HdbZ.Calculation.ETA.Strategies
{
    /// <summary>
    /// Erstellung der HDBZ für den Nachweis für die Kraft durch Durchstanzen
    /// für Eckstützen.
    /// </summary>
    internal class HDBZPositionForUoutStrategy_Corner : HDBZPositionForUoutStrategy_Base
    {
        #region Konstruktoren

        public HDBZPositionForUoutStrategy_Corner()
        {
        }

        #endregion

        #region Über die Basisklasse überschriebene Methoden

        public override void CreateHDBZPositions(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            // Only corner geometry is handled; any other edge type, or a null model, leaves the
            // list unchanged.
            if (model is null || model.EdgeType != EEdgeType.Corner)
            {
                return;
            }

            // The edge directions choose the corner; if neither edge matches one of the four
            // pairs, or an edge is null, nothing is created.
            if (model.EdgeX != null && model.EdgeY != null &&
                model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Negative)
            {
                //Eckstütze an der oberen linken Kante angesetzt
                // Flug-/Balkonplatte:
                CreatePerimeter_CornerTopLeft(hdbzName, model, distanceToColumn);
                //Liste sortieren
                model.hDBZPositions.Sort();
            }
            else if (model.EdgeX != null && model.EdgeY != null &&
                model.EdgeX.Direction == EMathDirection.Positive && model.EdgeY.Direction == EMathDirection.Positive)
            {   //Eckstütze an der oberen rechten Kante angesetzt
                // Flug-/Balkonplatte:
                CreatePerimeter_CornerTopRight(hdbzName, model, distanceToColumn);
                //Liste sortieren
                model.hDBZPositions.Sort();
            }
            else if (model.EdgeY != null && model.EdgeX != null &&
                model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Negative)
            {   //Eckstütze an der unteren linken Kante angesetzt
                // Flug-/Balkonplatte:
                CreatePerimeter_CornerBottomLeft(hdbzName, model, distanceToColumn);
                //Liste sortieren
                model.hDBZPositions.Sort();
            }
            else if (model.EdgeY != null && model.EdgeX != null &&
                model.EdgeX.Direction == EMathDirection.Negative && model.EdgeY.Direction == EMathDirection.Positive)
            {   //Eckstütze an der unteren rechten Kante angesetzt
                // Flug-/Balkonplatte:
                CreatePerimeter_CornerBottomRight(hdbzName, model, distanceToColumn);
                //Liste sortieren
                model.hDBZPositions.Sort();
            }
        }

        #endregion

        #region Methoden privat

        /// <summary>
        /// Erstellt Positionen, wenn die ETA an einer Stütze am Rand an der oberen linkem
        /// Ecke des Polygons angeordnet ist.
        /// </summary>
        private void CreatePerimeter_CornerTopLeft(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            #region 1. Element auf den Rand/Kante absetzen (Kraft am Rand wird ermittelt)

            IHDBZPosition _hDBZPosition = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);

            //halbe Länge
            double length0 = _hDBZPosition.Bounds.Height / 2 + 50;

            _hDBZPosition.Rotate(270 + model.EdgeY.Angle);

            //Punkt 1
            Vector2D p3 = new Vector2D(0, -(model.ColumnBounds.Height / 2 + distanceToColumn));
            Vector2D p4 = new Vector2D(-(model.ColumnBounds.Width / 2), -(model.ColumnBounds.Height / 2 + distanceToColumn));

            double width = model.ColumnBounds.Width / 2;

            Vector2D p5 = new Vector2D(-(width + System.Math.Abs(model.EdgeY.r)), 0);
            Vector2D p6 = new Vector2D(-(width + System.Math.Abs(model.EdgeY.r)), 100);
            p6.RotateAt(model.EdgeY.Angle, p5);

            // Where the ring's bottom line meets the sloped left edge of the slab, shifted along
            // that line by length0.
            Vector2D point1 = VectorGeo.IntersectionLineLine(p3, p4, p5, p6) + new Vector2D(length0, 0);

            // If the shifted point lands past the ring's right side, the element is placed on the
            // right side instead, shifted upward by length0.
            if (point1.X > model.ColumnBounds.Width / 2 + distanceToColumn)
            {
                //Neue Gerade 
                Vector2D p11 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D p22 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 + distanceToColumn);

                point1 = VectorGeo.IntersectionLineLine(p11, p22, p5, p6) + new Vector2D(0, length0);
            }

            _hDBZPosition.Translate(point1.X, point1.Y);

            //Erstes Element hinzufügen
            model.hDBZPositions.Add(_hDBZPosition);

            #endregion



            #region 2. Element auf den Rand setzen (Kraft am Rand wird ermittelt)

            // Half an effective depth back from the lower-right corner of the ring, on its bottom
            // line.
            point1 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);

            _hDBZPosition = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);

            //2. Element drehen
            _hDBZPosition.Rotate(270);

            //Zweite Pos. verschieben in Abhängigkeit der Drehung
            _hDBZPosition.Translate(point1.X - (_hDBZPosition.PerimeterPoint1 - _hDBZPosition.InsertPoint).Length, point1.Y);


            //2.Element hinzufügen
            model.hDBZPositions.Add(_hDBZPosition);

            #endregion



            #region 2.1. Ein weiterer Hammerkopfbügel wird direkt neben das 2. HB auf den Rand gesetzt.

            //Prüfen, ob Stützenrand schief ist
            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                AddIntermediateElements(model, hdbzName, 270, model.dm, distanceToColumn);
            }

            //Neuer Punkt
            point1 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn,
                -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);


            _hDBZPosition = ProductFactory.CreateHdbZPosition(hdbzName, model.dm);

            //Position Sprite bestimmen
            _hDBZPosition.Translate(point1.X, point1.Y + (_hDBZPosition.PerimeterPoint1 - _hDBZPosition.InsertPoint).Length);

            model.hDBZPositions.Add(_hDBZPosition);

            #endregion



            #region 3. Element parallel zur Wand anordnen (Kraft am Rand ist Null!) aber die Kräfte sind gering

            _hDBZPosition = ProductFactory.CreateHdbZPosition(hdbzName,model.dm);

            _hDBZPosition.Rotate(0 + model.EdgeX.Angle);

            //Punkt 3
            Vector2D p1 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, 0);
            Vector2D p2 = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2);

            double heigth = model.ColumnBounds.Height / 2;

            Vector2D p7 = new Vector2D(0, heigth + System.Math.Abs(model.EdgeX.r));
            // Es sollte auch nicht schief sein
            Vector2D p8 = new Vector2D(100, heigth + System.Math.Abs(model.EdgeX.r));
            p8.RotateAt(model.EdgeX.Angle, p7);

            // Where the ring's right side meets the sloped top edge, shifted downward by length0;
            // if that falls below the ring, the bottom line is used instead.
            point1 = VectorGeo.IntersectionLineLine(p1, p2, p7, p8) + new Vector2D(0, -length0);

            if (point1.Y < -model.ColumnBounds.Height / 2 - distanceToColumn)
            {
                //Neue Gerade 
                Vector2D p1n = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), -model.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D p2n = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);

                point1 = VectorGeo.IntersectionLineLine(p1n, p2n, p7, p8) - new Vector2D(length0, 0);
            }

            _hDBZPosition.Translate(point1.X, point1.Y);

            //Element hinzufügen
            model.hDBZPositions.Add(_hDBZPosition);

            #endregion



            #region Abschließende Schritte

            //Prüfen, ob Stützenrand schief ist
            if (System.Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                //Zwischenelemente löschen, welche oft auserhalb des Perimeters liegen
                DeleteElementsOutside_EdgeX(model);
            }

            //Prüfen, ob Stützenrand schief ist
            if (System.Math.Abs(model.EdgeY.Angle) > 0.1)
            {
                DeleteElementsOutside_EdgeY(model);
            }

            #endregion

        }//TopLeftCorner


        /// <summary>
        /// Erstellt Positionen, wenn die ETA an einer Stütze am Rand an der oberen rechten
        /// Ecke des Polygons angeordnet ist.
        /// </summary>
        private void CreatePerimeter_CornerTopRight(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            //Winkel umstellen
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            // Built as top-left, then mirrored in x, which turns a left corner into a right one.
            CreatePerimeter_CornerTopLeft(hdbzName, model, distanceToColumn);

            //Winkel umstellen
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            //Tranzformationsmatrix
            var TransrotM = new Matrix(-1, 0, 0, 1, 0, 0);

            foreach (var position in model.hDBZPositions)
            {
                // The result of TransformVector2D is not assigned, so this depends on it changing
                // InsertPoint and Direction in place; Refresh is then called on each element.
                TransrotM.TransformVector2D(position.InsertPoint);

                TransrotM.TransformVector2D((Vector2D)position.Direction);

                position.Refresh();
            }
        }//TopRightCorner


        /// <summary>
        /// Erstellt Positionen, wenn die ETA an einer Stütze am Rand an der unteren linken
        /// Ecke des Polygons angeordnet ist.
        /// </summary>
        private void CreatePerimeter_CornerBottomLeft(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            //Winkel umstellen
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            // Built as top-left, then mirrored in y, which turns a top corner into a bottom one.
            CreatePerimeter_CornerTopLeft(hdbzName, model, distanceToColumn);

            //Winkel umstellen
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            //Tranzformationsmatrix
            var transrotM = new Matrix(1, 0, 0, -1, 0, 0);

            foreach (var _hdbzPosition in model.hDBZPositions)
            {
                transrotM.TransformVector2D(_hdbzPosition.InsertPoint);

                transrotM.TransformVector2D((Vector2D)_hdbzPosition.Direction);

                _hdbzPosition.Refresh();
            }
        }//BottomLeftCorner


        /// <summary>
        /// Erstellt Positionen, wenn die ETA an einer Stütze am Rand an der unteren rechten
        /// Ecke des Polygons angeordnet ist.
        /// </summary>
        private void CreatePerimeter_CornerBottomRight(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            // Turning by 180 degrees is the same as mirroring in both axes, and the two sign flips
            // of the angles cancel, so the angles are left as they are here.
            CreatePerimeter_CornerTopLeft(hdbzName, model, distanceToColumn);

            //Tranzformationsmatrix
            var transrotM = new Matrix(-1, 0, 0, -1, 0, 0);

            foreach (var _hdbzPosition in model.hDBZPositions)
            {
                transrotM.TransformVector2D(_hdbzPosition.InsertPoint);

                transrotM.TransformVector2D((Vector2D)_hdbzPosition.Direction);

                _hdbzPosition.Refresh();
            }
        }//BottomRightCorner


        #endregion
    }
}
