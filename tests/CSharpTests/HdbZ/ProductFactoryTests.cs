/*
 * Builds HDB-Z positions from product names found in the product data. It checks that rotation and
 * translation carry the bar geometry, perimeter points, bounds and direction along with the
 * position, and that a name missing from the data throws ArgumentException.
 */
using System;
using SellaVia.Measurement;
using Xunit;

namespace HdbZ.Project.Tests
{
    public class ProductFactoryTests
    {
        [Fact]
        public void ElementOfTheProductData_TurnedAndMoved_KeepsItsBarsAtThePerimeterPoints()
        {
            var position = ProductFactory.CreateHdbZPosition("HDB-Z 16/300/30/30", 250);
            position.Rotate(90);
            position.Translate(1000, 0);

            // HdbZProducts.xml, dA 16: BarDistance 55, legs a = c = 160, anchor head 48. The
            // middle leg spans dm at 80 degrees: b = 250 / sin 80, in plan 250 / tan 80.
            Assert.Equal(250 / Math.Sin(80 * Math.PI / 180), ((BarGeometry)position.Element.Bar).b.get_Value(Linear.mm), 6);
            // After the 90 degree turn and the 1000 mm shift, the perimeter points lie half the
            // bar distance of 55 either side of 1000: 1027.5 and 972.5.
            Assert.Equal(1027.5, position.PerimeterPoint1.X, 6);
            Assert.Equal(972.5, position.PerimeterPoint2.X, 6);
            Assert.Equal(55 + 48, position.Bounds.Width, 3);
            Assert.Equal(320 + 250 / Math.Tan(80 * Math.PI / 180), position.Bounds.Height, 3);
            Assert.Equal(90, position.Direction.Angle, 9);
        }

        [Fact]
        public void ProductNotInTheProductData_IsRefused()
        {
            Assert.Throws<ArgumentException>(() => ProductFactory.CreateHdbZPosition("HDB-Z 11/300/30/30", 200));
        }
    }
}
