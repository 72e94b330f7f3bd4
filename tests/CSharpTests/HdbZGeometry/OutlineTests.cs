/*
 * Checks two outline builders by the polylines they yield: the schematic plan of an element's two
 * bars and the section of a clamping plate. Each builder is enumerated as a sequence of polylines,
 * and their points are compared with coordinates worked out by hand.
 */
using System.Linq;
using HdbZ.Geometry.Plan;
using SellaVia.Math;
using SellaVia.Measurement;
using Xunit;
using Element = HdbZ.Project.HdbZ;
using SectionPlate = HdbZ.Geometry.Section.ClampingPlateModel;

namespace HdbZ.Geometry.Tests
{
    public class OutlineTests
    {
        [Fact]
        public void SchematicPlan_TwoBarsAtBarDistanceJoinedAtTheStart_AtOneTenthScale()
        {
            var element = new Element();
            element.Bar.Diameter.Value(Linear.mm, 20);
            element.BarDistance.Value(Linear.mm, 100);
            element.Bar.ConstructionPoints["StartPointPlan"] = new Vector2D(0, 0);
            element.Bar.ConstructionPoints["EndPointPlan"] = new Vector2D(1000, 0);

            var plan = new SchematicPlan(element);

            var lines = plan.Select(p => string.Join(" ", p.Points.Select(v => $"{v.X:0.##},{v.Y:0.##}"))).ToArray();
            // At one tenth scale the 1000 mm run is 100 long. The bar axes sit at plus and minus
            // 5, half of 100 mm, and each bar's two lines lie one radius, 1, either side of its
            // axis. The last line joins the inner lines at the start.
            Assert.Equal(new[] { "0,6 100,6", "0,4 100,4", "0,-4 100,-4", "0,-6 100,-6", "0,4 0,-4" }, lines);
        }

        [Fact]
        public void SectionOfTheClampingPlate_ThreePlatesSideBySideFromTheOffsetCorner()
        {
            var plate = new HdbZ.Project.ClampingPlate();
            plate.a.Value(Linear.mm, 100);
            plate.b.Value(Linear.mm, 50);
            plate.c.Value(Linear.mm, 20);
            plate.Height.Value(Linear.mm, 8);
            plate.OffsetX.Value(Linear.mm, 30);
            plate.OffsetY.Value(Linear.mm, 10);

            var section = new SectionPlate(plate);

            var xs = section.Select(p => (p.Points.Min(v => v.X), p.Points.Max(v => v.X))).ToArray();
            Assert.Equal(new[] { (-30.0, 70.0), (-80.0, -30.0), (-100.0, -80.0) }, xs);
            Assert.All(section, p => Assert.Equal((-18.0, -10.0), (p.Points.Min(v => v.Y), p.Points.Max(v => v.Y))));
        }
    }
}
