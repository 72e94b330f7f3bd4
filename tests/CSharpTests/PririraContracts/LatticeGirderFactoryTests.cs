/*
 * Round-trips a lattice girder through its own XML text and the factory that reads it back. It
 * also checks that a node of another element, or one with an unparsable attribute, gives null
 * instead of throwing.
 */
using System.Xml;
using Pririra.Contracts;
using Pririra.Contracts.Factories;
using SellaVia.Math;
using Xunit;

namespace CSharpTests.PririraContracts
{
    public class LatticeGirderFactoryTests
    {
        private static XmlNode Node(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        [Fact]
        public void GirderWrittenByGetXMLValuesIsReadBackEqual()
        {
            // The name contains XML special characters to test escaping. 0.1 + 0.2 is a double
            // that only survives a full-precision round trip, and direction (0, -1) is expected
            // back as 270 degrees.
            var girder = new LatticeGirder
            {
                Name = "KT 800 <a&b>", Length = 1250.5, Height = 0.1 + 0.2, UpperLoopOfDiagonals = 12,
                BasePoint = new Vector2D(-100.25, 300), Direction = new Vector2D(0, -1),
                IsFrontOfColumn = true, IsIncludingDiagonals = false
            };

            ILatticeGirder read = LatticeGirderFactory.CreateFromXML(Node(girder.GetXMLValues()));

            Assert.Equal(girder.Name, read.Name);
            Assert.Equal(girder.Length, read.Length);
            Assert.Equal(girder.Height, read.Height);
            Assert.Equal(girder.UpperLoopOfDiagonals, read.UpperLoopOfDiagonals);
            Assert.Equal(girder.BasePoint.X, read.BasePoint.X);
            Assert.Equal(girder.BasePoint.Y, read.BasePoint.Y);
            Assert.Equal(270, read.Direction.Angle, 9);
            Assert.True(read.IsFrontOfColumn);
            Assert.False(read.IsIncludingDiagonals);
        }

        [Theory]
        [InlineData("<StudRail Name=\"x\" />")]
        [InlineData("<LatticeGirder Name=\"x\" Length=\"abc\" />")]
        public void UnreadableNodeGivesNull(string xml)
        {
            Assert.Null(LatticeGirderFactory.CreateFromXML(Node(xml)));
        }
    }
}
