/*
 * Turns a stud rail into one string by converting each element through XML_StudRailElement and
 * joining the outputs in element order. A rail with no elements gives an empty string.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using System;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_StudRail
    {
        private IStudRail _studRail;
        private EElementPlacing _site;

        public XML_StudRail(IStudRail studRail, EElementPlacing site)
        {
            _studRail = studRail;
            _site = site;
        }

        public string GetXMLNementschek(PointD point, double angle)
        {
            string result = string.Empty;
            foreach (IStudRailElement element in _studRail.Elements)
            {
                XML_StudRailElement xml_Element = new XML_StudRailElement(element, _site);
                // A new point is made for each element, so offsets do not add up. The insert point
                // is moved along x by the element's distance, then passed to Geo.DrivePoint_DEG
                // with the insert point and the rail's direction angle.
                PointD cPoint = new PointD(_studRail.InsertPoint.X, _studRail.InsertPoint.Y, 0);
                cPoint.X += element.DistanceToInsertPoint;
                Geo.DrivePoint_DEG(cPoint, _studRail.InsertPoint.ToPointD(), _studRail.Direction.Angle);
                result += xml_Element.GetXMLNementschek(point, angle, cPoint, _studRail.Direction.Angle);
            }
            return result;
        }
    }
}
