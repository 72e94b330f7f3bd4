/*
 * Runs the HDB-Z arrangement strategy from its factory on column models and checks where it puts
 * the elements. The nested Model carries everything the strategy reads: column geometry, ring
 * count, product name, layout type and one tangential spacing factor per ring, each a multiple of
 * dm. Each test builds one column, calls GetArrangement once and inspects the returned Elements by
 * ring number, insert point, direction and outline.
 */
using System;
using System.Linq;
using HdbZ.Contracts;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Perimeter.Contracs;
using Xunit;

namespace HdbZ.Arrangement.Tests
{
    public class ArrangementTests
    {
        private class Model : IArrangementModel
        {
            public IPerimeterModel GeometryModel { get; set; }
            public int RingCount { get; set; }
            public string HDBZName { get; set; } = "HDB-Z 10/300/30/30";
            public EHdbZArrangement ArrangementType { get; set; } = EHdbZArrangement.满布;
            public IHDBZArrangement Arrangement { get; set; }
            /// <summary>
            /// The factors are multiplied by dm, so with dm = 200 ring 1 is filled every 150 mm and
            /// ring 2 every 250 mm, which the element counts of the first test depend on.
            /// </summary>
            public double TangentialDistanceFactor_Ring1 { get; set; } = 0.75;
            public double TangentialDistanceFactor_Ring2 { get; set; } = 1.25;
            public double TangentialDistanceFactor_Ring3 { get; set; } = 1.75;
            public double TangentialDistanceFactor_Ring4n { get; set; } = 2.0;
            public SlabTyp SlabType { get; set; }
            public double lx { get; set; }
            public double ly { get; set; }
            public IApplicationService ServiceContainer { get; set; }
        }

        [Fact]
        public void InnerRectangularColumn_RingsHalfDmApart_SidesFilledAtTheTangentialSpacing()
        {
            var column = new RectangleModel(400, 400) { dm = 200, EdgeType = EEdgeType.None };
            var model = new Model { GeometryModel = column, RingCount = 2 };

            IHDBZArrangement arrangement = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy().GetArrangement(model);

            // Ring 1 hugs the column: four corner elements 0.3 dm out along the diagonals, and
            // between two corners (400 + 2 * 0.3 * 200 / sqrt 2 = 484.9 apart) trunc(485 / 150) = 3
            // elements for the ring-1 spacing 0.75 dm.
            var ring1 = arrangement.Elements.Where(n => n.RingNumber == 1).ToList();
            Assert.Equal(4 + 4 * 3, ring1.Count);
            // The multiplier sets every element outside the quadrant beyond the upper right column
            // corner (200, 200) to zero, so the maximum is the corner element's distance from that
            // corner, 0.3 * 200 = 60.
            Assert.Equal(0.3 * 200, ring1.Max(n => Math.Sqrt(Math.Pow(n.InsertPoint.X - 200, 2) + Math.Pow(n.InsertPoint.Y - 200, 2))
                * (n.InsertPoint.X > 200 && n.InsertPoint.Y > 200 ? 1 : 0)), 6);

            // Ring 2 lies 0.5 dm further out, 0.8 dm from the column face. Each side runs between
            // two end elements 0.5 dm in from the corner less half the bar distance (x = +-240),
            // filled at 1.25 dm: trunc(480.1 / 250) = 1 more, so 3 per side.
            var ring2 = arrangement.Elements.Where(n => n.RingNumber == 2).ToList();
            Assert.Equal(4 * 3, ring2.Count);
            // Angles between 89 and 91 degrees pick the elements that point straight up, which is
            // the top side of ring 2.
            var top = ring2.Where(n => n.Direction.Angle > 89 && n.Direction.Angle < 91).Select(n => n.InsertPoint).ToList();
            Assert.Equal(new[] { -240.0, 0.0, 240.0 }, top.Select(p => Math.Round(p.X, 6)).OrderBy(x => x));
            Assert.All(top, p => Assert.Equal(200 + 0.8 * 200, p.Y, 6));

            // Each element is an HDB-Z 10 of the product data, pointing away from the column.
            Assert.All(arrangement.Elements, n => Assert.Equal(10, n.Element.Bar.Diameter.get_Value(SellaVia.Measurement.Linear.mm)));
            // A positive dot product of insert point and direction means the element points away
            // from the column centre at the origin.
            Assert.All(ring1, n => Assert.True(n.InsertPoint.X * n.Direction.X + n.InsertPoint.Y * n.Direction.Y > 0));
        }

        [Fact]
        public void EdgeColumn_NoElementReachesOverTheTopEdge()
        {
            var column = new RectangleModel(400, 400)
            {
                dm = 200,
                EdgeType = EEdgeType.Edge,
                EdgeX = new EdgeModel { r = 300, Direction = EMathDirection.Positive }
            };
            var model = new Model { GeometryModel = column, RingCount = 2 };

            IHDBZArrangement arrangement = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy().GetArrangement(model);

            // The slab edge lies 300 above the column face, at y = 500.
            Assert.NotEmpty(arrangement.Elements);
            // Every outline point of every element must stay at or below the edge at y = 500, and
            // the next check makes sure the side below the column still gets elements.
            Assert.All(arrangement.Elements, n => Assert.All(n.BoundsContur, p => Assert.True(p.Y <= 500)));
            Assert.Contains(arrangement.Elements, n => n.InsertPoint.Y < -200);
        }

        [Fact]
        public void EconomicalEdgeLayoutOfOneRing_PlacesEachElementOnce()
        {
            var column = new CircleModel(400)
            {
                dm = 200,
                EdgeType = EEdgeType.Edge,
                EdgeX = new EdgeModel { r = 300, Direction = EMathDirection.Positive }
            };
            var model = new Model { GeometryModel = column, RingCount = 1, ArrangementType = EHdbZArrangement.经济对角线 };

            IHDBZArrangement arrangement = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy().GetArrangement(model);

            Assert.NotEmpty(arrangement.Elements);
            // Insert points rounded to 0.001 mm are counted as distinct pairs, so any element
            // placed twice at the same spot makes the counts differ.
            Assert.Equal(arrangement.Elements.Count, arrangement.Elements.Select(n => (Math.Round(n.InsertPoint.X, 3), Math.Round(n.InsertPoint.Y, 3))).Distinct().Count());
        }
    }
}
