/*
 * Checks the plan outlines that the geometry service builds from the view controller's position:
 * column, slab and opening contours in millimetres around the column centre. Each test gets a
 * fresh production container with the inert services and a 400 x 300 column with dm = DmY = 200
 * mm. Points rounds coordinates so that whole arrays can be compared exactly. A second container
 * without the ApplicationServices assembly checks that calculation events alone leave the
 * arrangement null.
 */
using System;
using System.ComponentModel;
using System.Linq;
using ASFrame.Extensions;
using SellaVia.Math;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Geometry;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.Geometry.Tests
{
    public class PlanGeometryTests
    {
        // GeometryService subscribes to the calculation and grid services when it is loaded; the
        // calculation's part is not in the build and the grid service cannot be made under Mono (it
        // holds its WPF dialog), so the tests bring inert ones, marked as services so that the
        // program's own container (GetInstance loads every assembly beside the tests) has them too.
        [Service]
        private class Calculation : ICalculationService
        {
            /// <summary>
            /// Every query answers null or false and Start and Clear do nothing; only Raise
            /// produces events.
            /// </summary>
            public IStatus Status => null;
            public bool IsBusy => false;
            public ICalculationStrategy CalculationStrategy => null;
            public ICalculationStrategy PririraCalculationStrategy => null;
            /// <summary>
            /// Started and Requesting are declared for the interface but never raised.
            /// </summary>
            public event ICalculationService.CalculatedEventHandler Calculated;
            public event EventHandler Started;
            public event EventHandler Cleared;
            public event IRequesting.RequestingEventHandler Requesting;
            public void Clear() { }
            public void Start() { }
            /// <summary>
            /// Fires Cleared, then Calculated, so a test can run the geometry service's handlers
            /// for both events in that order.
            /// </summary>
            public void Raise() { Cleared?.Invoke(this, EventArgs.Empty); Calculated?.Invoke(this, EventArgs.Empty); }
            public object GetService(Type serviceType) => null;
            public void OnApplicationServiceLoadFinished(IApplicationService sender) { }
            public void Dispose() { }
        }

        [Service]
        private class Grid : IReinforcementGridService
        {
            /// <summary>
            /// The grid service answers null for options and results; its visibility flags only
            /// store what is set.
            /// </summary>
            public IReinforcementGridOptions ReinforcementGridOptions => null;
            public IReinforcementGridResults ReinforcementGridResults => null;
            public bool Reinforcement2DVisble { get; set; }
            public bool Reinforcement3DVisble { get; set; }
            public event PropertyChangedEventHandler PropertyChanged;
            public event IReinforcementGridService.TransparencyValueChangedEventHandler TransparencyValueChanged;
            public void ShowReinforcementGridOptionsDialog() { }
            public void OnTransparencyValueChanged(int alpha) { }
            public void OnApplicationServiceLoadFinished(IApplicationService sender) { }
            public void Dispose() { }
        }

        private readonly IGeometryService service;
        private readonly HDBPosition position;

        // The service as the program finds it, following the view controller's position: a
        // 400 x 300 column in a slab of dm = 200 mm.
        public PlanGeometryTests()
        {
            // Production runtime, like the program, so the service and view controller are the
            // real ones.
            var services = new ApplicationServices(ApplicationRuntime.Production);
            // The inert services are added before LoadServices, so they are already present when
            // GeometryService subscribes at load.
            services.AddService(new Calculation());
            services.AddService(new Grid());
            // Loading the ApplicationServices assembly is what provides the view controller and
            // its position.
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly, typeof(GeometryServiceFactory).Assembly });
            service = ((IServiceProvider)services).GetService<IGeometryService>();
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            // Unit case 1 is the starting case; the edge test switches to 2.
            position.Common.UnitCase = 1;
            // set_a gives the x side and the indexer the y side: the column contour spans plus or
            // minus 200 by plus or minus 150.
            position.Geometry.Column.set_a(Linear.mm, 400);
            position.Geometry.Column[Linear.mm] = 300;
            // dm = 200 mm sets the slab's extent beyond the column face: 6 dm = 1200 mm in the
            // first test.
            position.Geometry.Slab.dm[Linear.mm] = 200;
            position.Geometry.Slab.DmY[Linear.mm] = 200;
        }

        /// <summary>
        /// Rounding to 6 decimals removes floating-point noise before exact comparison.
        /// </summary>
        private static double[][] Points(IPolygon polygon) =>
            polygon.Points.Select(p => new[] { Math.Round(p.X, 6), Math.Round(p.Y, 6) }).ToArray();

        /// <summary>
        /// Adds the opening to the list first, then sets dy, dx and xs on it; xs is the centre in
        /// x, and the centre lies at y = 0.
        /// </summary>
        private Opening AddOpening(double xs, double dx, double dy)
        {
            var opening = new Opening();
            // The opening is in the position's list before its sizes are set.
            position.Geometry.OpeningsList.Add(opening);
            opening.set_dy(Linear.mm, dy);
            opening.set_dx(Linear.mm, dx);
            opening.set_xs(Linear.mm, xs);
            return opening;
        }

        [Fact]
        public void RectangularColumnWithOpeningGivesColumnSlabAndOpeningOutlines()
        {
            // A 300 x 200 opening centred at x = 600.
            AddOpening(600, 300, 200);

            var geometry = service.Geometry3D;
            Assert.Equal(new[] { new[] { -200.0, -150 }, new[] { 200.0, -150 }, new[] { 200.0, 150 }, new[] { -200.0, 150 } },
                Points(geometry.ColumnContour));
            // Corners at 600 plus or minus 150 and 0 plus or minus 100, in counter-clockwise order
            // like the column.
            Assert.Equal(new[] { new[] { 450.0, -100 }, new[] { 750.0, -100 }, new[] { 750.0, 100 }, new[] { 450.0, 100 } },
                Points(Assert.Single(geometry.OpeningContours)));
            // No edge: each side lies 6 dm = 1200 beyond the column face, drawn as a break line.
            Assert.Equal(new[] { -1400.0, -1350 }, Points(geometry.SlabContour)[0]);
            // 200 + 1200 = 1400 in x and 150 + 1200 = 1350 in y; the opposite corner must be among
            // the points too.
            Assert.Contains(Points(geometry.SlabContour), p => p[0] == 1400 && p[1] == -1350);
        }

        [Fact]
        public void OpeningWithoutDyIsCircularWithDxAsDiameter()
        {
            // dy = 0 selects the round opening.
            AddOpening(600, 300, 0);

            var contour = Assert.Single(service.Geometry3D.OpeningContours);
            // The circle is approximated by 32 points, each 150 = 300 / 2 from the centre (600,
            // 0).
            Assert.Equal(32, contour.Points.Count);
            Assert.All(contour.Points, p => Assert.Equal(150, Math.Sqrt((p.X - 600) * (p.X - 600) + p.Y * p.Y), 6));
        }

        [Fact]
        public void EdgeColumnSlabEndsStraightAtTheEdgeDistance()
        {
            // Unit case 2 with IsEdgeUp puts the free edge on the top side at distance e.
            position.Common.UnitCase = 2;
            position.Geometry.Column.IsEdgeUp = true;
            position.Geometry.Column.set_e(Linear.mm, 250);

            // The top side is the free edge 150 + 250 above the centre, a straight line without
            // the break line's points above it.
            var points = service.Geometry3D.SlabContour.Points;
            // Without the edge, the top would reach 1350; the maximum of 400 shows the edge
            // replaced it.
            Assert.Equal(400, points.Max(p => p.Y), 6);
        }

        [Fact]
        public void CalculationEventsWithoutViewControllerLeaveNoArrangement()
        {
            // A container of its own, without the ApplicationServices assembly, so it has no view
            // controller.
            var services = new ApplicationServices(ApplicationRuntime.Production);
            var calculation = new Calculation();
            services.AddService(calculation);
            services.AddService(new Grid());
            // Only the geometry assembly is loaded, which yields the geometry service alone.
            services.LoadServices(new[] { typeof(GeometryServiceFactory).Assembly });

            // Cleared and Calculated reach the geometry service without a position to read.
            calculation.Raise();
            // The arrangement stays null, and the events above raise no exception.
            Assert.Null(((IServiceProvider)services).GetService<IGeometryService>().Geometry3D.Arrangement);
        }

        [Fact]
        public void SingleFoundationSlabIsItsLxByLyRectangle()
        {
            // A single foundation replaces the break-line slab by an LX x LY rectangle centred on
            // the column.
            position.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation;
            position.Geometry.Slab.SingleFoundationLX[Linear.mm] = 2000;
            position.Geometry.Slab.SingleFoundationLY[Linear.mm] = 1600;

            // 2000 / 2 = 1000 and 1600 / 2 = 800, regardless of the column's size.
            Assert.Equal(new[] { new[] { -1000.0, -800 }, new[] { 1000.0, -800 }, new[] { 1000.0, 800 }, new[] { -1000.0, 800 } },
                Points(service.Geometry3D.SlabContour));
        }
    }
}
