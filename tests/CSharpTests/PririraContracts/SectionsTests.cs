using System;
using Pririra.Contracts.Factories;
using Pririra.Graphic.Sections;
using SellaVia.Math;
using Xunit;

namespace CSharpTests.PririraContracts
{
    public class SectionsTests
    {
        [Fact]
        public void ArcSweepsItsAngleInItsSense()
        {
            var arc = new ArcSection { CenterVector = new Vector2D(0, 0), StartVector = new Vector2D(10, 0), EndVector = new Vector2D(0, 10) };

            arc.Rotation = EMathRotation.CCW;
            Assert.Equal(90, arc.TotalAngle, 9);
            arc.Rotation = EMathRotation.Backward;
            Assert.Equal(270, arc.TotalAngle, 9);
        }

        [Fact]
        public void DiagonalRisesOverHalfTheApexSpacing()
        {
            // Bend radii 22.5 (bottom) and 14.5 (top), offset 9: the rising run of a 200 mm girder
            // covers 100 mm, and the falling run mirrors it.
            double a = ValueFactoty.Alpha1(200);
            double straight = (200 - 9 - 37 * (1 - Math.Cos(a))) / Math.Sin(a);
            Assert.Equal(100, 37 * Math.Sin(a) + straight * Math.Cos(a), 9);
            Assert.Equal(Math.PI - a, ValueFactoty.Alpha2(200), 12);
        }
    }
}
