/*
 * Holds the result of an arrangement run: a success flag, the placed elements and the break
 * points. BreakPoint orders itself against other positions first by ring number, then by the angle
 * of its insert point, and on a matching angle by the angle of its direction, so mixed lists can
 * be sorted around each ring.
 */
using System;
using System.Collections.Generic;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    [Serializable]
    public class Arrangement : IHDBZArrangement
    {
        /// <summary>
        /// Starts true, and both lists start empty rather than null, so callers can add to them
        /// without a check.
        /// </summary>
        public bool IsSuccess { get; set; } = true;
        public List<IHDBZPosition> Elements { get; set; } = new List<IHDBZPosition>();
        public List<ISimpleHDBZPosition> BreakPoints { get; set; } = new List<ISimpleHDBZPosition>();

        public Arrangement()
        {
        }
    }

    [Serializable]
    public class BreakPoint : ISimpleHDBZPosition, IComparable<ISimpleHDBZPosition>
    {
        public string ElementName { get; set; } = "BreakPoint";
        public UnitVector2D Direction { get; set; } = new UnitVector2D(1, 0);
        public BreakPoint()
        {
        }

        public Vector2D InsertPoint { get; set; }
        public int RingNumber { get; set; }

        public int CompareTo(ISimpleHDBZPosition other)
        {
            if (other == this) return 0;

            // Lower ring numbers sort first, and angles are only compared within the same ring.
            int ringCompareResultIndex = RingNumber.CompareTo(other.RingNumber);
            if (ringCompareResultIndex != 0) return ringCompareResultIndex;

            var otherInsertPoint = other.InsertPoint;
            var insertPoitn = InsertPoint;

            double thisAngle = Math.Round(insertPoitn.Angle, 5);
            if (thisAngle < 0) thisAngle = (thisAngle + 2 * Math.PI) % 360;

            double otherAngle = Math.Round(otherInsertPoint.Angle, 5);
            if (otherAngle < 0) otherAngle = (otherAngle + 2 * Math.PI) % 360;

            // Angles closer than 0.0001 count as equal, so positions on the same ray are ordered
            // by the angle of their direction instead, with a null direction counting as 0.
            if (Math.Abs(thisAngle - otherAngle) < 0.0001)
            {
                thisAngle = Direction != null ? Direction.Angle : 0;
                otherAngle = other.Direction != null ? other.Direction.Angle : 0;
            }

            return thisAngle.CompareTo(otherAngle);
        }
    }
}
