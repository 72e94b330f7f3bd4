/*
 * Describes an arc corridor: the part of a circle around Midpoint with Radius that sweeps from
 * StartAngle to EndAngle, or a full circle when only the centre and radius are given. Changing the
 * centre or the radius rebuilds the arc's end points. Changing an angle rebuilds the normalised
 * start and sweep used by the sector test. GetPlumbPointOnSection drops a query point radially
 * onto the circle and accepts it only inside the sector, returning the unit radial direction with
 * it.
 */
using SOLRITO.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class RotateCorridor : IRotateCorridor
    {
        private double startAngle;
        private double endAngle;
        private double radius;

        /// <summary>
        /// Start angle reduced to [0, 360) and the sweep from start to end, both kept up to date by
        /// SetCalAngles.
        /// </summary>
        private double _calAngleNullBase;
        private double _calEndAngleBaseNull;

        public RotateCorridor(Vector2D midPoint, double radius) : this(midPoint, radius, 0, 360)
        {
        }

        private Vector2D midpoint;
        /// <summary>
        /// Midpoint is set first because the Radius setter rebuilds the end points from it.
        /// SetStartEndVec runs last because the angle setters do not refresh the end points.
        /// </summary>
        public RotateCorridor(Vector2D midPoint, double radius, double startAngle, double endAngle)
        {
            Midpoint = midPoint;
            Radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;

            SetCalAngles();

            SetStartEndVec();
        }

        public Vector2D StartVec { get; set; }
        public Vector2D EndVec { get; set; }
        public Vector2D Midpoint
        {
            get
            { return midpoint; }
            set
            {
                midpoint = value;
                SetStartEndVec();
            }
        }

        public Vector2D GetPlumbPointOnSection(Vector2D p, ref Vector2D studRailDirectionPlumbPointToP)
        {
            // The point at distance Radius from Midpoint on the line toward p.
            Vector2D result = VectorGeo.GetPointOnLineWithDistance(Midpoint, p, Radius);
            if (result != null && IsPointInSector(result))
            {
                Vector2D studRailDirectionPlumbPointToPInLoop = result - Midpoint;
                studRailDirectionPlumbPointToPInLoop.Normalize();
                studRailDirectionPlumbPointToP = studRailDirectionPlumbPointToPInLoop;
            }
            else
            {
                result = null;
                studRailDirectionPlumbPointToP = null;
            }
            return result;
        }

        public double Radius
        {
            get { return radius; }
            set
            {
                radius = value;
                SetStartEndVec();
            }
        }

        public double StartAngle
        {
            get { return startAngle; }
            set
            {
                startAngle = value;
                SetCalAngles();
            }
        }

        public double EndAngle
        {
            get { return endAngle; }
            set
            {
                endAngle = value;
                SetCalAngles();
            }
        }

        public void SetCalAngles()
        {
            _calAngleNullBase = StartAngle;
            _calEndAngleBaseNull = EndAngle - StartAngle;

            // An exact 360 is left as is so a full circle keeps a sweep of 360 and accepts every
            // direction, where reducing it would give 0. For example, start 300 and end 60 give a
            // sweep of -240, which becomes 120.
            if (_calAngleNullBase != 360) _calAngleNullBase = _calAngleNullBase % 360;
            if (_calEndAngleBaseNull != 360) _calEndAngleBaseNull = _calEndAngleBaseNull % 360;

            if (_calAngleNullBase < 0) _calAngleNullBase = _calAngleNullBase + 360;
            if (_calEndAngleBaseNull < 0) _calEndAngleBaseNull = _calEndAngleBaseNull + 360;
        }

        private void SetStartEndVec()
        {
            // Each end is (Radius, 0) turned by its angle and then shifted by Midpoint.
            StartVec = new Vector2D(Radius, 0);
            EndVec = new Vector2D(Radius, 0);

            StartVec.Rotate(StartAngle);
            StartVec.X += Midpoint.X;
            StartVec.Y += Midpoint.Y;

            EndVec.Rotate(EndAngle);
            EndVec.X += Midpoint.X;
            EndVec.Y += Midpoint.Y;
        }

        private bool IsPointInSector(Vector2D p)
        {
            var pMinusCenter = p - Midpoint;
            // Example with start 300 and sweep 120: a point at 10 gives (10 - 300) % 360 = -290,
            // which wraps to 70. That is within 120, so the point is inside.
            double angle = (pMinusCenter.Angle - _calAngleNullBase) % 360.0;

            if (angle < 0)
            {
                angle += 360;
            }

            return angle <= _calEndAngleBaseNull;
        }
    }
}
