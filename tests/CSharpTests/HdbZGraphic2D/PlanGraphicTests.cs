using System.ComponentModel;
using System.Drawing;
using System.Linq;
using HdbZ.Arrangement;
using HdbZ.Contracts;
using SellaVia.Math;
using SellaVia.ViewGraphic;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Perimeter.Contracs;
using SOLRITO.Project;
using Xunit;

namespace HdbZ.Graphic2D.Tests
{
    /// <summary>
    /// The HDB-Z plan of a 400 x 400 mm column 300 mm from a slab edge above it, dm = 200 mm, two
    /// rings of HDB-Z 10 elements as the arrangement strategy places them, drawn by the graphic
    /// factory into a bitmap (viewport units are mm / 10).
    /// </summary>
    public class PlanGraphicTests
    {
        private class Model : IArrangementModel
        {
            public IPerimeterModel GeometryModel { get; set; }
            public int RingCount { get; set; }
            public string HDBZName { get; set; } = "HDB-Z 10/300/30/30";
            public EHdbZArrangement ArrangementType { get; set; } = EHdbZArrangement.满布;
            public IHDBZArrangement Arrangement { get; set; }
            public double TangentialDistanceFactor_Ring1 { get; set; } = 0.75;
            public double TangentialDistanceFactor_Ring2 { get; set; } = 1.25;
            public double TangentialDistanceFactor_Ring3 { get; set; } = 1.75;
            public double TangentialDistanceFactor_Ring4n { get; set; } = 2.0;
            public SlabTyp SlabType { get; set; }
            public double lx { get; set; }
            public double ly { get; set; }
            public IApplicationService ServiceContainer { get; set; }
        }

        /// <summary>The colours the plan takes; a change is reported as the program's colour controller does.</summary>
        private class Colors : IColorProxyController, INotifyPropertyChanged
        {
            private Color m_color1 = Color.Blue;
            public Color HdbZColor1
            {
                get { return m_color1; }
                set { m_color1 = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(HdbZColor1))); }
            }
            public Color HdbZColor2 => Color.Magenta;
            public Color DimensionLineColor => Color.Black;
            public event PropertyChangedEventHandler PropertyChanged;
        }

        private readonly IHDBZArrangement arrangement;
        private readonly Colors colors = new Colors();
        private readonly Bitmap bitmap = new Bitmap(400, 400);
        private readonly vp_Picture picture;

        public PlanGraphicTests()
        {
            var column = new RectangleModel(400, 400)
            {
                dm = 200,
                EdgeType = EEdgeType.Edge,
                EdgeX = new EdgeModel { r = 300, Direction = EMathDirection.Positive }
            };
            arrangement = HDBZArrangementStrategyFactory.GetHDBZArrangementStrategy().GetArrangement(new Model { GeometryModel = column, RingCount = 2 });
            var viewport = new vp_Viewport();
            viewport.SetPictureControls(bitmap);
            picture = new vp_Picture(viewport) { BackColor = Color.White };
        }

        private PlanGraphic[] DrawPlan()
        {
            var position = new HDBPosition();
            position.Common.UnitCase = 1;
            picture.Add(GraphicFactory.CreateVibrationChannelsWithDimensionlines(position, picture.Viewport, arrangement));
            picture.Add(GraphicFactory.CreateMotionCorridors(picture.Viewport, arrangement));
            var plans = arrangement.Elements.Select(element => GraphicFactory.CreatePlan(picture.Viewport, element, PointF.Empty, colors, null)).ToArray();
            foreach (var plan in plans)
                picture.Add(plan);
            picture.Viewport.SetMargin(10, 10);
            picture.Reset();
            picture.Viewport.Size(0, 0, bitmap.Width, bitmap.Height, true);
            return plans;
        }

        private Color ColorAt(double x, double y)
        {
            var viewport = picture.Viewport;
            double scale = 1 / (viewport[1] - viewport[0]);
            return bitmap.GetPixel((int)((x - viewport[0]) * scale), (int)((viewport.get_Y_phys(0) - y) * scale));
        }

        private static Color[] LineColors(vp_PartPicture graphic) =>
            graphic.Collection.OfType<vp_PolyLine>().Select(line => line.LineColor).Distinct().ToArray();

        [Fact]
        public void PlanDrawsEachElementAtItsPlaceInTheColourOfItsRing()
        {
            var plans = DrawPlan();

            Assert.Equal(arrangement.Elements.Count, plans.Length);
            foreach (var plan in plans)
            {
                // Odd rings in the second colour, even rings in the first; each outline holds the
                // element's insert point.
                Assert.Equal(new[] { plan.Position.RingNumber % 2 == 0 ? Color.Blue : Color.Magenta }, LineColors(plan));
                Assert.True(SellaVia.Math.Geo.PointInPolygon(plan.BoundingPolygon, new PointD(plan.Position.InsertPoint.X / 10, plan.Position.InsertPoint.Y / 10)));
            }
            // Ring 2 runs its corridor up x = 360 mm: its vibration channel, 10 cm wide, is drawn
            // orange about it (x = 31 ... 41) between its elements at y = -24 and -4.3 cm.
            Assert.Equal(Color.Orange.ToArgb(), ColorAt(39, -15).ToArgb());
            Assert.Equal(Color.White.ToArgb(), ColorAt(44, -15).ToArgb());
        }

        [Fact]
        public void DimensionLinesOfEachRingSpanItsChannels()
        {
            DrawPlan();

            // Per ring a horizontal and a vertical line over its straight corridors widened by
            // the 50 mm channel offset on each side, in viewport units: ring 1 runs from x = -260
            // to 260 and y = -260 to 500 mm, ring 2 from -360 to 360 and -360 to 500.
            var texts = ((vp_PartPicture)picture.Collection[0]).Collection.OfType<vp_PartPicture>()
                .SelectMany(p => p.Collection.OfType<vp_Dimensional_Line>()).Select(line => line.Text.Text);
            Assert.Equal(new[] { "62", "86", "82", "96" }, texts);
        }

        [Fact]
        public void ChangedColourReachesTheOutlineAtItsNextReleaseAndConstructiveElementsStayGreen()
        {
            arrangement.Elements[0].Element.ElementType = EElementType.ConstructiveElement;
            var plans = DrawPlan();
            var ring2 = plans.First(plan => plan.Position.RingNumber == 2);

            colors.HdbZColor1 = Color.Cyan;

            // The element's colour follows the controller at once; its outline keeps the active
            // colour until the element is released after a drag.
            Assert.Equal(Color.Cyan, ring2.HdbZColor);
            Assert.Equal(new[] { Color.Blue }, LineColors(ring2));
            ring2.release();
            Assert.Equal(new[] { Color.Cyan }, LineColors(ring2));
            Assert.Equal(new[] { Color.Green }, LineColors(plans[0]));
        }

        [Fact]
        public void PressOnAConstructiveElementKeepsItsOutlineGreen()
        {
            arrangement.Elements[0].Element.ElementType = EElementType.ConstructiveElement;
            var plans = DrawPlan();
            var viewport = picture.Viewport;
            double scale = 1 / (viewport[1] - viewport[0]);
            var insert = plans[0].Position.InsertPoint;
            var press = new System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1,
                (int)System.Math.Round((insert.X / 10 - viewport[0]) * scale), (int)System.Math.Round((viewport.get_Y_phys(0) - insert.Y / 10) * scale), 0);

            Assert.True(plans[0].IsMouseOver(press));
            Assert.Equal(new[] { Color.Green }, LineColors(plans[0]));
        }
    }
}
