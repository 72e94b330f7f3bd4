/*
 * Places the inner rings of HdbZ positions around an oval or round column and leaves the outer
 * rings to the rectangular base strategy. BuildArrangements sends the first one or two rings to
 * CreateInnerRingsOval. A square-bounded column gets a full circle of positions. Any other column
 * gets two semicircles joined by straight sides. Blade columns put positions on the semicircle
 * ends plus up to four on the straight sides, while other columns have their straight sides filled
 * by AddIntermediateElementsOnColumn. The layout is built with the long side on x and turned 90
 * degrees when the column is taller than wide.
 */
using SOLRITO.Perimeter.Contracs;
using HdbZ.Project;
using System;
using System.Resources;
using System.Windows.Media;

namespace HdbZ.Arrangement
{
    /// <summary>
    /// Keeps the rectangular strategy's handling of outer rings and replaces only the ring building
    /// and the blade-column deltas.
    /// </summary>
    class ArrangementStrategy_OvalInternal : ArrangementStrategy_RectangularInternal
    {
        public ArrangementStrategy_OvalInternal(MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// Builds one arrangement holding every ring; ring numbers start at 1 and run up to
        /// RingCount, so ring 1 is laid out even when RingCount is 0.
        /// </summary>
        protected override void BuildArrangements(Contracts.IArrangementModel arrangementModel)
        {
            var arrangement = new Arrangement();
            this.Arrangements.Add(arrangement);
            // With RingCount 3 rings 1 and 2 follow the oval and ring 3 follows CreateRing; with
            // RingCount 2 only ring 1 is oval and ring 2 already uses CreateRing.
            int maxRingPos = arrangementModel.RingCount > 2 ? 2 : 1;
            for (int ringPos = 1; ringPos <= maxRingPos; ringPos++)
            {
                this.CreateInnerRingsOval(arrangementModel, arrangement, ringPos);
            }
            for (int ringNumber = maxRingPos + 1; ringNumber <= arrangementModel.RingCount; ringNumber++)
            {
                this.CreateRing(arrangementModel, arrangement, ringNumber);
            }
        }

        /// <summary>
        /// Uses the model itself if it is an IColumnRectangleModel, otherwise its BaseModel; the
        /// result is half the shorter side, e.g. x 0.6 and y 0.4 give 0.2.
        /// </summary>
        protected override double DeltaXBladeColumn(IPerimeterModel model)
        {
            var mod = model is IColumnRectangleModel ? (model as IColumnRectangleModel)
               : (model as Contracts.IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return Math.Min(mod.x, mod.y) / 2;
        }

        /// <summary>
        /// Gives the same value as DeltaXBladeColumn, so both axes use the half shorter side.
        /// </summary>
        protected override double DeltaYBladeColumn(IPerimeterModel model)
        {
            var mod = model is IColumnRectangleModel ? (model as IColumnRectangleModel)
               : (model as Contracts.IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return Math.Min(mod.x, mod.y) / 2;
        }

        /// <summary>
        /// Appends one ring of positions for the given ring number to the arrangement, centred on
        /// the column origin.
        /// </summary>
        protected void CreateInnerRingsOval(Contracts.IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var perimeterModel = arrangementModel.GeometryModel;
            // Clearance from the column face grows by half a dm per ring: 0.30 dm for ring 1 and
            // 0.80 dm for ring 2.
            var safetyDistance = (0.30 + 0.50 * (ringNumber - 1)) * perimeterModel.dm;
            // Element count before this ring, so that later steps address only the positions this
            // call adds.
            var index = arrangement.Elements.Count;
            var motionCorridors = this.motionCorridorStrategy.CreateMotionCorridorsOnColumn(perimeterModel, ringNumber);
            double st;
            switch (ringNumber)
            {
                case 1:
                    st = arrangementModel.TangentialDistanceFactor_Ring1 * perimeterModel.dm;
                    break;
                case 2:
                    st = arrangementModel.TangentialDistanceFactor_Ring2 * perimeterModel.dm;
                    break;
                case 3:
                    st = arrangementModel.TangentialDistanceFactor_Ring3 * perimeterModel.dm;
                    break;
                default:
                    st = arrangementModel.TangentialDistanceFactor_Ring4n * perimeterModel.dm;
                    break;
            }
            // Number of chords of length st needed to go around a circle of radius half the
            // shorter side plus clearance, rounded up: st 1 and radius 2 give 2π / (2·asin 0.25) ≈
            // 12.4, so 13.
            var angle = SellaVia.Math.MathPlus.RoundUp<int>(2 * Math.PI / (2.0 * Math.Asin(st / (2.0 * (Math.Min(perimeterModel.ColumnBounds.Width, perimeterModel.ColumnBounds.Height) / 2.0 + safetyDistance)))));
            // A ring never has fewer than 8 positions, whatever the spacing.
            var totalElementCount = Math.Max(8, angle);
            var totalAngle = 360.0 / totalElementCount;
            SellaVia.Math.Vector2D basePoint;
            // Width and height within 0.001 count as a round column, which is filled with one
            // evenly spaced circle of positions, each facing outward along its angle.
            if (Math.Abs(perimeterModel.ColumnBounds.Width - perimeterModel.ColumnBounds.Height) < 0.001)
            {
                for (int i = 0; i < totalElementCount; i++)
                {
                    basePoint = new SellaVia.Math.Vector2D(perimeterModel.ColumnBounds.Width / 2.0 + safetyDistance, 0);
                    basePoint.Rotate(i * totalAngle);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(i * totalAngle);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }
                // The orientation step further down is skipped here because a circle needs no
                // turn.
                return;
            }
            // a is the longer and b the shorter side, so the oval is always built with its long
            // axis on x.
            float a = perimeterModel.ColumnBounds.Width, b = perimeterModel.ColumnBounds.Height;
            if (perimeterModel.ColumnBounds.Height > perimeterModel.ColumnBounds.Width)
            {
                a = perimeterModel.ColumnBounds.Height;
                b = perimeterModel.ColumnBounds.Width;
            }

            // The oval is two semicircles of radius r whose centres sit at ±c/2 on x, joined by
            // straight sides of length c.
            var c = a - b;
            var r = b / 2;
            if (perimeterModel.aIsBladeColumn || perimeterModel.bIsBladeColumn)
            {
                var mod = perimeterModel is IColumnRectangleModel ? (perimeterModel as IColumnRectangleModel)
               : (perimeterModel as Contracts.IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                // Larger of x1 and y1, used below to decide whether the straight sides get extra
                // positions.
                var x = Math.Max(mod.x1, mod.y1);
                #region Obtiene semicirculos en porción recta y se adiciona posición media en ellos
                var r1 = r + (0.30 + 0.50 * (ringNumber - 1)) * perimeterModel.dm;
                // Chord count for half a circle of the ring radius, at least 2, spread over 180
                // degrees.
                angle = SellaVia.Math.MathPlus.RoundUp<int>(Math.PI / (2.0 * Math.Asin(st / (2.0 * r1))));
                totalElementCount = Math.Max(2, angle);
                totalAngle = 180.0 / totalElementCount;
                // The loop is inclusive, so each semicircle gets count + 1 positions and both its
                // 270 and 90 degree ends; the right one runs from 270 through 0 to 90.
                for (int i = 0; i <= totalElementCount; i++)
                {
                    basePoint = new SellaVia.Math.Vector2D(r + safetyDistance, 0);
                    var ang = (270 + i * totalAngle) % 360;
                    basePoint.Rotate(ang);
                    basePoint.Translate(c / 2, 0);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(ang);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }
                // The left semicircle runs from 90 through 180 to 270 around the centre at -c/2.
                for (int i = 0; i <= totalElementCount; i++)
                {
                    basePoint = new SellaVia.Math.Vector2D(r + safetyDistance, 0);
                    var ang = (90 + i * totalAngle) % 360;
                    basePoint.Rotate(ang);
                    basePoint.Translate(-c / 2, 0);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(ang);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }

                // Extra straight-side positions are added only when x/2 - r exceeds the ring 1
                // tangential spacing, whichever ring is being built.
                if (x / 2 - r > arrangementModel.TangentialDistanceFactor_Ring1 * perimeterModel.dm + 0.001)
                {
                    // One point on the top straight line, reflected into all four quadrants; top
                    // positions face 90 degrees and bottom ones 270.
                    basePoint = new SellaVia.Math.Vector2D(c / 2 - (x / 2 - r) / 2, b / 2 + safetyDistance);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(90);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);

                    pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(270);
                    pos.Translate(basePoint.X, -basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);

                    pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(90);
                    pos.Translate(-basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);

                    pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(270);
                    pos.Translate(-basePoint.X, -basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }

                #endregion
            }
            else
            {
                // An odd count is raised by one so that both semicircles get the same number, e.g.
                // 13 becomes 14.
                if (totalElementCount % 2 != 0)
                {
                    totalElementCount += 1;
                }
                totalAngle = 360.0 / totalElementCount;
                // From here totalElementCount is the number of positions per semicircle.
                totalElementCount = totalElementCount / 2;
                for (int i = 1; i <= totalElementCount; i++)
                {
                    basePoint = new SellaVia.Math.Vector2D(r + safetyDistance, 0);
                    // Angles are offset by half a step so that no position sits on a semicircle
                    // end: with 14 positions the step is 25.71 and the right side runs 282.86,
                    // 308.57 … 77.14.
                    var ang = (270 + totalAngle / 2 + (i - 1) * totalAngle) % 360;
                    basePoint.Rotate(ang);
                    basePoint.Translate(c / 2, 0);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(ang);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }

                for (int i = 1; i <= totalElementCount; i++)
                {
                    basePoint = new SellaVia.Math.Vector2D(r + safetyDistance, 0);
                    var ang = (90 + totalAngle / 2 + (i - 1) * totalAngle) % 360;
                    basePoint.Rotate(ang);
                    basePoint.Translate(-c / 2, 0);
                    var pos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
                    pos.Rotate(ang);
                    pos.Translate(basePoint.X, basePoint.Y);
                    pos.MotionCorridors = motionCorridors;
                    pos.RingNumber = ringNumber;
                    arrangement.Elements.Add(pos);
                }
                // The four straight-side end points are taken as references before any inserts,
                // because the first fill shifts the list indices.
                var pos1 = arrangement.Elements[index + totalElementCount - 1];
                var pos2 = arrangement.Elements[index + totalElementCount];
                var pos3 = arrangement.Elements[index + 2 * totalElementCount - 1];
                var pos4 = arrangement.Elements[index];
                // The top side is filled from the last right-hand position to the first left-hand
                // one facing 90 degrees, and the bottom side from the last left-hand to the first
                // right-hand facing 270.
                this.AddIntermediateElementsOnColumn(arrangement, arrangementModel, pos1, pos2, 90, motionCorridors, ringNumber);
                this.AddIntermediateElementsOnColumn(arrangement, arrangementModel, pos3, pos4, 270, motionCorridors, ringNumber);
            }

            #region Orientacion de la columna rectangular
            // A column taller than wide gets this ring's positions, from index onward, passed to
            // TransformVector2D with a 90 degree rotation, so that the layout built along x lies
            // along y.
            if (perimeterModel.ColumnBounds.Height > perimeterModel.ColumnBounds.Width)
            {
                var matrix = new Matrix();
                matrix.Rotate(90);
                a = perimeterModel.ColumnBounds.Height;
                b = perimeterModel.ColumnBounds.Width;

                for (int i = index; i < arrangement.Elements.Count; i++)
                {
                    SellaVia.Math.Extensions.TransformVector2D(matrix, arrangement.Elements[i].InsertPoint);
                    SellaVia.Math.Extensions.TransformVector2D(matrix, (SellaVia.Math.Vector2D)arrangement.Elements[i].Direction);
                }
            }
            #endregion
        }

        /// <summary>
        /// Places evenly spaced positions on a straight side between two semicircle end points,
        /// each facing the given angle.
        /// </summary>
        private void AddIntermediateElementsOnColumn(Arrangement arrangement, Contracts.IArrangementModel arrangementModel, Contracts.IHDBZPosition element1, Contracts.IHDBZPosition element2, double angle, SOLRITO.Contracts.IMotionCorridors<Contracts.IHDBZPosition> motionCorridors, int ringNumber)
        {
            var perimeterModel = arrangementModel.GeometryModel;
            double st;
            switch (ringNumber)
            {
                case 1:
                    st = arrangementModel.TangentialDistanceFactor_Ring1 * perimeterModel.dm;
                    break;
                case 2:
                    st = arrangementModel.TangentialDistanceFactor_Ring2 * perimeterModel.dm;
                    break;
                case 3:
                    st = arrangementModel.TangentialDistanceFactor_Ring3 * perimeterModel.dm;
                    break;
                default:
                    st = arrangementModel.TangentialDistanceFactor_Ring4n * perimeterModel.dm;
                    break;
            }
            float a = perimeterModel.ColumnBounds.Width, b = perimeterModel.ColumnBounds.Height;
            if (perimeterModel.ColumnBounds.Height > perimeterModel.ColumnBounds.Width)
            {
                a = perimeterModel.ColumnBounds.Height;
                b = perimeterModel.ColumnBounds.Width;
            }
            // Shifts element1 onto the straight line: with ring radius R = b/2 + clearance this is
            // R·(1 − sin θ), where θ is element1's direction mod 90, e.g. θ 77.14 gives about
            // 0.025 R.
            var safetyDistance = (double)(b / 2.0 + (0.30 + 0.50 * (ringNumber - 1)) * perimeterModel.dm) - Math.Sin(((SellaVia.Math.Vector2D)element1.Direction).Angle % 90 * Math.PI / 180) * (b / 2.0 + (0.30 + 0.50 * (ringNumber - 1)) * perimeterModel.dm);
            var basePoint = new SellaVia.Math.Vector2D(safetyDistance, 0);
            basePoint.Rotate(angle);
            var pos = element1.InsertPoint + basePoint;
            var spacingVector = element2.InsertPoint - element1.InsertPoint;
            var positionPerimeterTotalLength = spacingVector.Length;
            // First guess for the count from the end-point distance, with 0.1 of slack, e.g.
            // length 5 and st 1 give 5.
            var total = (int)(Math.Truncate((positionPerimeterTotalLength + 0.1) / st));

            var spacing = this.GetSameSpacingsOnColumn(positionPerimeterTotalLength, safetyDistance, total + 1, out var deltaAngle);
            // If the even spacing for that count is still over st by more than 0.01, one more
            // position is added and the spacing is computed again.
            if (spacing > st + 0.01)
            {
                total++;
                spacing = this.GetSameSpacingsOnColumn(positionPerimeterTotalLength, safetyDistance, total + 1, out deltaAngle);
            }
            spacingVector.Normalize();
            var spacingVector1 = new SellaVia.Math.Vector2D(spacingVector);
            spacingVector *= spacing;
            // Only the first step from the shifted start is shortened by cos(deltaAngle); each
            // later step uses the full spacing.
            spacingVector1 *= spacing * Math.Cos(deltaAngle);
            for (int i = 0; i < total; i++)
            {
                var localpos = ProductFactory.CreateHdbZPosition(element1.Element.Name, perimeterModel.dm);
                localpos.Rotate(angle);
                var newInsertPoint = i == 0 ? pos + spacingVector1 : pos + spacingVector;
                localpos.Translate(newInsertPoint.X, newInsertPoint.Y);
                localpos.MotionCorridors = motionCorridors;
                localpos.RingNumber = ringNumber;
                // Each new position is inserted directly after element1, so in the list they come
                // out in reverse order of placement.
                arrangement.Elements.Insert(arrangement.Elements.IndexOf(element1) + 1, localpos);
                pos = localpos.InsertPoint;
            }

        }
    }
}
