/*
 * Measures, for one ring of an arrangement, the largest or smallest straight distance between
 * neighbouring elements. Both methods collect that ring's elements and break points into one list
 * and sort it with the positions' own comparer so it runs around the ring. They then walk each
 * neighbouring pair, including the wrap from last to first. A pair is measured only when both ends
 * are elements, so a break point cuts the chain.
 */
using System;
using System.Linq;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    public class DistanceMeasurement
    {
        public DistanceMeasurement()
        {
        }

        public double GetMaxDistance(Arrangement arrangement, int ring)
        {
            int index = 0;
            int indexGo = 1;

            double maxDistance = 0;
            var studRails = arrangement.Elements.Where(n => n.RingNumber == ring).ToList();
            var breakPoints = arrangement.BreakPoints.Where(n => n.RingNumber == ring).ToList();
            // Union also drops duplicates by default equality, and Sort uses the default comparer,
            // so every entry must implement IComparable or Sort throws.
            var studRailsAndBreakPoint = studRails.Union(breakPoints).ToList();
            studRailsAndBreakPoint.Sort();

            for (int i = 0; i < studRailsAndBreakPoint.Count; i++)
            {
                index = i;
                // Example: sorted [A, B, P, C] with P a break point gives the pairs A-B, B-P, P-C
                // and C-A, and only A-B and C-A are measured. With one element the pair is that
                // element with itself, giving 0.
                indexGo = (i + 1) % studRailsAndBreakPoint.Count;
                if (studRailsAndBreakPoint[index] is IHDBZPosition && studRailsAndBreakPoint[indexGo] is IHDBZPosition)
                {
                    maxDistance = Math.Max((studRailsAndBreakPoint[index].InsertPoint - studRailsAndBreakPoint[indexGo].InsertPoint).Length, maxDistance);
                }
            }
            // Returns 0 when no pair qualifies, including an empty ring.
            return maxDistance;
        }
        public double GetMinDistance(Arrangement arrangement, int ring)
        {
            int index = 0;
            int indexGo = 1;

            double minDistance = double.MaxValue;
            var studRails = arrangement.Elements.Where(n => n.RingNumber == ring).ToList();
            var breakPoints = arrangement.BreakPoints.Where(n => n.RingNumber == ring).ToList();
            var studRailsAndBreakPoint = studRails.Union(breakPoints).ToList();
            studRailsAndBreakPoint.Sort();

            for (int i = 0; i < studRailsAndBreakPoint.Count; i++)
            {
                index = i;
                indexGo = (i + 1) % studRailsAndBreakPoint.Count;
                if (studRailsAndBreakPoint[index] is IHDBZPosition && studRailsAndBreakPoint[indexGo] is IHDBZPosition)
                {
                    minDistance = Math.Min((studRailsAndBreakPoint[index].InsertPoint - studRailsAndBreakPoint[indexGo].InsertPoint).Length, minDistance);
                }
            }
            // Returns double.MaxValue when no pair qualifies, including an empty ring.
            return minDistance;
        }
    }
}
