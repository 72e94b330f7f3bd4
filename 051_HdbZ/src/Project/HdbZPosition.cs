using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using HdbZ.Contracts;
using SOLRITO.Contracts;
using SellaVia.Math;

namespace HdbZ.Project
{
    /// <summary>
    /// One placed HDB-Z element: its element, insert point, direction and ring. Bounds, the
    /// bounds contour and the two perimeter points follow each move and turn.
    /// </summary>
    [Serializable]
    public class HdbZPosition : IHDBZPosition
    {
        private readonly HdbZ element;

        public HdbZPosition(HdbZ element, Vector2D insertPoint, UnitVector2D direction)
        {
            this.element = element;
            InsertPoint = insertPoint;
            Direction = direction;
            Refresh();
        }

        public IHDBZ Element => element;

        public string ElementName => element.Name;

        public Vector2D InsertPoint { get; private set; }

        public UnitVector2D Direction { get; private set; }

        public int RingNumber { get; set; }

        public RectangleF Bounds { get; private set; }

        public List<Vector2D> BoundsContur { get; private set; }

        /// <summary>The bar on the right of the direction, at the insert point.</summary>
        public Vector2D PerimeterPoint1 { get; private set; }

        /// <summary>The bar on the left of the direction, at the insert point.</summary>
        public Vector2D PerimeterPoint2 { get; private set; }

        [field: NonSerialized]
        public IMotionCorridors<IHDBZPosition> MotionCorridors { get; set; }

        public IHDBZPosition Clone()
        {
            var copy = new HdbZ
            {
                Name = element.Name,
                Bar = element.Bar,
                ClampingPlate = element.ClampingPlate,
                Tpiece = element.Tpiece,
                Bounds = element.Bounds,
                BarDistance = element.BarDistance,
                ElementType = element.ElementType,
                AngleAxisX = element.AngleAxisX,
                AngleAxisZ = element.AngleAxisZ
            };
            return new HdbZPosition(copy, new Vector2D(InsertPoint), new UnitVector2D(Direction))
            {
                RingNumber = RingNumber,
                MotionCorridors = MotionCorridors
            };
        }

        public void Translate(double x, double y)
        {
            InsertPoint = InsertPoint + new Vector2D(x, y);
            Refresh();
        }

        /// <summary>Turns the element about its insert point by the angle in degrees.</summary>
        public void Rotate(double rotationangle)
        {
            var direction = new Vector2D(Direction);
            direction.Rotate(rotationangle);
            Direction = new UnitVector2D(direction);
            Refresh();
        }

        public void Refresh()
        {
            RectangleF r = element.Bounds;
            BoundsContur = new List<Vector2D>
            {
                Place(new Vector2D(r.Left, r.Top)),
                Place(new Vector2D(r.Right, r.Top)),
                Place(new Vector2D(r.Right, r.Bottom)),
                Place(new Vector2D(r.Left, r.Bottom))
            };
            double minX = BoundsContur.Min(n => n.X), minY = BoundsContur.Min(n => n.Y);
            Bounds = new RectangleF((float)minX, (float)minY,
                (float)(BoundsContur.Max(n => n.X) - minX), (float)(BoundsContur.Max(n => n.Y) - minY));

            double half = element.BarDistance.get_Value(SellaVia.Measurement.Linear.mm) / 2;
            PerimeterPoint1 = Place(new Vector2D(0, -half));
            PerimeterPoint2 = Place(new Vector2D(0, half));
        }

        public int CompareTo(ISimpleHDBZPosition other) => Compare(this, other);

        /// <summary>
        /// Ring first, then the polar angle of the insert point, then the direction, as 048's gap
        /// markers (BreakPoint) compare: negative angles are shifted by 2 pi, so both orders agree
        /// in one sorted list.
        /// </summary>
        internal static int Compare(ISimpleHDBZPosition position, ISimpleHDBZPosition other)
        {
            if (other == position) return 0;
            int ring = position.RingNumber.CompareTo(other.RingNumber);
            if (ring != 0) return ring;
            double thisAngle = System.Math.Round(position.InsertPoint.Angle, 5);
            if (thisAngle < 0) thisAngle = (thisAngle + 2 * System.Math.PI) % 360;
            double otherAngle = System.Math.Round(other.InsertPoint.Angle, 5);
            if (otherAngle < 0) otherAngle = (otherAngle + 2 * System.Math.PI) % 360;
            if (System.Math.Abs(thisAngle - otherAngle) < 0.0001)
            {
                thisAngle = position.Direction != null ? position.Direction.Angle : 0;
                otherAngle = other.Direction != null ? other.Direction.Angle : 0;
            }
            return thisAngle.CompareTo(otherAngle);
        }

        private Vector2D Place(Vector2D local)
        {
            local.Rotate(Direction.Angle);
            return InsertPoint + local;
        }
    }
}
