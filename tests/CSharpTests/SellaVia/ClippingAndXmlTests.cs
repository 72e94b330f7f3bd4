/*
 * Exercises two helpers. PolygonIntersectsLines cuts a segment against a concave polygon into
 * inside and outside pieces ordered along the segment. The XML helpers write value elements and
 * read them back with typed defaults. The shared U shape has a bottom band from y 0 to 2 and two
 * arms, x 0–3 and x 7–10, rising to y 5.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Xml;
using SellaVia;
using SellaVia.Clipping;
using Xunit;

namespace SellaVia.Tests
{
    public class ClippingAndXmlTests
    {
        // A U-shaped polygon: a line along y = 3 crosses it in two pieces.
        private static readonly List<PointF> s_u = new List<PointF>
        {
            new PointF(0, 0), new PointF(10, 0), new PointF(10, 5), new PointF(7, 5),
            new PointF(7, 2), new PointF(3, 2), new PointF(3, 5), new PointF(0, 5)
        };

        [Fact]
        public void LineThroughAConcavePolygonIsCutIntoInsideAndOutsidePieces()
        {
            // At y = 3 only the arms are crossed, so the inside pieces run 0–3 and 7–10.
            var inside = PolygonIntersectsLines.GetLinesInSidePolygon(new PointF(-2, 3), new PointF(12, 3), s_u);
            Assert.Equal(2, inside.Count);
            Assert.Equal(new PointF(0, 3), inside[0][0]);
            Assert.Equal(new PointF(3, 3), inside[0][1]);
            Assert.Equal(new PointF(7, 3), inside[1][0]);
            Assert.Equal(new PointF(10, 3), inside[1][1]);

            // The outside pieces are −2–0, 3–7 and 10–12, in order along the line; each piece is a
            // pair of start and end points.
            var outside = PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(-2, 3), new PointF(12, 3), s_u);
            Assert.Equal(3, outside.Count);
            Assert.Equal(new PointF(-2, 3), outside[0][0]);
            Assert.Equal(new PointF(3, 3), outside[1][0]);
            Assert.Equal(new PointF(12, 3), outside[2][1]);
        }

        [Fact]
        public void NoPieceGivesNullAndTheBorderCountsAsInside()
        {
            // y = 1 from x 1 to 9 lies wholly in the bottom band, so there is no outside piece,
            // and the result is null rather than an empty list.
            Assert.Null(PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(1, 1), new PointF(9, 1), s_u));
            // y = −1 passes below the shape, so there is no inside piece.
            Assert.Null(PolygonIntersectsLines.GetLinesInSidePolygon(new PointF(-5, -1), new PointF(15, -1), s_u));
            // Along the bottom edge and beyond it: the edge part is inside, the rest outside.
            var outside = PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(-5, 0), new PointF(15, 0), s_u);
            // The pieces −5–0 and 10–15 remain; the shared stretch 0–10 counts as inside.
            Assert.Equal(2, outside.Count);
            Assert.Equal(new PointF(0, 0), outside[0][1]);
            Assert.Equal(new PointF(10, 0), outside[1][0]);
        }

        [Fact]
        public void ValueStringIsReadBackByGetAttributesAndParseEnum()
        {
            var doc = new XmlDocument();
            // The markup characters in the value must be escaped, or LoadXml would fail.
            doc.LoadXml("<R>" + XML.ValueString("Marking", "A<1> & \"B\"") + XML.ValueString("Type", "Critical")
                        + XML.ValueString("c", 2.5.ToString()) + "</R>");
            XmlNode root = doc.DocumentElement;
            Assert.Equal("A<1> & \"B\"", root.SelectSingleNode("Marking").GetAttributes("value", ""));
            Assert.Equal(2.5, root.SelectSingleNode("c").GetAttributes("value", 0d));
            // SelectSingleNode gives null for a missing element, and GetAttributes on it returns
            // the default, typed by the second argument.
            Assert.Equal(0d, root.SelectSingleNode("Missing").GetAttributes("value", 0d));
            Assert.Equal(SellaVia.Log.ELogType.Critical, root.SelectSingleNode("Type").ParseEnum("value", SellaVia.Log.ELogType.Bug));
            // "A<1> & "B"" names no ELogType, so ParseEnum falls back to the given default.
            Assert.Equal(SellaVia.Log.ELogType.Bug, root.SelectSingleNode("Marking").ParseEnum("value", SellaVia.Log.ELogType.Bug));
            // <, &, ", > and the control character U+0001 are dropped, leaving A, B and 1.
            Assert.Equal("AB1", XML.RemoveNotAllowXMLChars("<A&\"B\u0001\">1"));
        }
    }
}
