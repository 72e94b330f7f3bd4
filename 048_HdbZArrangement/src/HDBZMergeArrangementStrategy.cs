/*
 * Combines two element arrangements into one, ring by ring. If either input is missing or empty
 * the other is returned as it is, and null comes back only when both are null. Otherwise each
 * element of the result is rebuilt with one shared element name and the given dm. Angle, position,
 * ring number and corridors are copied from whichever input has more elements in that ring.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Measurement;
using System;
using System.Linq;

namespace HdbZ.Arrangement
{
    internal class HDBZMergeArrangementStrategy : IHDBZMergeArrangementStrategy
    {
        public HDBZMergeArrangementStrategy()
        {
        }

        public IHDBZArrangement CreateArrangement(IHDBZArrangement arrangement1, IHDBZArrangement arrangement2, double dm)
        {
            if (arrangement1 == null && arrangement2 == null)
            {
                return null;
            }

            if (arrangement1 != null)
            {
                if (arrangement2 == null || arrangement2.Elements.Count == 0)
                {
                    return arrangement1;
                }
            }

            if (arrangement2 != null)
            {
                if (arrangement1 == null || arrangement1.Elements.Count == 0)
                {
                    return arrangement2;
                }
            }

            var result = new Arrangement();

            //选择最终使用的HDBZ名称
            string hdbzName;
            // The name is taken from the first element of whichever input has the larger bar
            // diameter in mm; a tie goes to arrangement1.
            if (arrangement1.Elements[0].Element.Bar.Diameter.Value(SellaVia.Measurement.Linear.mm)
                >= arrangement2.Elements[0].Element.Bar.Diameter.Value(SellaVia.Measurement.Linear.mm))
            {
                hdbzName = arrangement1.Elements[0].Element.Name;
            }
            else
            {
                hdbzName = arrangement2.Elements[0].Element.Name;
            }

            //确认需要插入部品的最大行序
            int ringCount = Math.Max(arrangement1.Elements.Max(n => n.RingNumber), arrangement2.Elements.Max(n => n.RingNumber));

            for (int i = 1; i <= ringCount; i++)
            {
                IHDBZArrangement arrangementSelected;
                // Ties go to arrangement1. For example, 6 elements against 4 in ring 2 means ring
                // 2 is copied from arrangement1 only, and a ring empty in both adds nothing.
                if (arrangement1.Elements.Where(n => n.RingNumber == i).Count()
                    >= arrangement2.Elements.Where(n => n.RingNumber == i).Count())
                {
                    arrangementSelected = arrangement1;
                }
                else
                {
                    arrangementSelected = arrangement2;
                }

                foreach (var element in arrangementSelected.Elements.Where(n => n.RingNumber == i))
                {
                    var ele = ProductFactory.CreateHdbZPosition(hdbzName, dm);
                    ele.Rotate(element.Direction.Angle);
                    ele.Translate(element.InsertPoint.X, element.InsertPoint.Y);
                    // The new element refers to the same corridors object as its source element.
                    ele.MotionCorridors = element.MotionCorridors;
                    ele.RingNumber = element.RingNumber;
                    result.Elements.Add(ele);
                }
            }

            result.Elements.Sort();

            return result;
        }
    }
}
