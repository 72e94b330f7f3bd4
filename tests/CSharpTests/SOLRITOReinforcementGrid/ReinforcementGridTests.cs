/*
 * Drives the reinforcement calculation manager through reflection on its private members. It
 * builds the slab and opening clipping polygons, cuts bars along X, and handles cancelled and
 * failed background runs. It also checks that grid options survive cloning the position, that the
 * mesh dialog offers only catalogued meshes, and that the options dialog edits a copy and reorders
 * elements within their layer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using SellaVia.Clipping;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.ReinforcementGrid.Tests
{
    // The bars are WPF vectors (PresentationCore, which Mono lacks), so the grid service cannot be
    // made here: the tests follow the calculation manager's clipping, which is 2D, and the options.
    public class ReinforcementGridTests
    {
        /// <summary>
        /// Reaches the manager's private instance fields and methods.
        /// </summary>
        private const BindingFlags Member = BindingFlags.NonPublic | BindingFlags.Instance;
        private readonly IViewController viewController;
        private readonly HDBPosition position;

        // An inner column of 400 x 400 in a slab of dm = 200: the grid spans 7 dm on each side of
        // the column, -1600 to 1600 in both directions.
        public ReinforcementGridTests()
        {
            // Each test builds its own services from the ApplicationServices assembly and takes
            // the position from that view controller.
            var services = new ApplicationServices(ApplicationRuntime.Production);
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly });
            viewController = (IViewController)((IServiceProvider)services).GetService(typeof(IViewController));
            position = (HDBPosition)((SellaVia.Common.IController)viewController).Model;
            position.Common.UnitCase = 1;
            position.Geometry.Column.set_a(Linear.mm, 400);
            // Both column sides are set to 400, one through set_a and one through the indexer.
            position.Geometry.Column[Linear.mm] = 400;
            position.Geometry.Slab.dm[Linear.mm] = 200;
        }

        /// <summary>
        /// Adds the opening to the list before setting dy, dx and xs; ys is left as is unless a
        /// test sets it afterwards.
        /// </summary>
        private void AddOpening(double xs, double dx, double dy)
        {
            var opening = new Opening();
            position.Geometry.OpeningsList.Add(opening);
            opening.set_dy(Linear.mm, dy);
            opening.set_dx(Linear.mm, dx);
            opening.set_xs(Linear.mm, xs);
        }

        /// <summary>
        /// Copies the polygon's vertices into PointF for the clipping helpers.
        /// </summary>
        private static List<PointF> Points(vp_Polygon polygon) =>
            Enumerable.Range(0, polygon.Count).Select(i => new PointF((float)polygon[i].X, (float)polygon[i].Y)).ToList();

        // A bar along X at height y cut in ClipBar's steps: to the slab outline, each piece at the
        // first opening, then the rest at every opening; the openings are grown by covers of 30.
        private List<List<PointF>> ClipBarAlongX(float y)
        {
            var type = typeof(ReinforcementCalculationManager);
            var manager = new ReinforcementCalculationManager(viewController);
            // Covers of 30 on both axes; the opening polygons are grown by them, which gives the
            // 420 and 780 ends below.
            type.GetField("_nomCx", Member).SetValue(manager, 30.0);
            type.GetField("_nomCy", Member).SetValue(manager, 30.0);
            type.GetMethod("SetClippingPolygon", Member).Invoke(manager, null);
            type.GetMethod("setOpeningClippingPolygons", Member).Invoke(manager, null);
            var openings = (List<vp_Polygon>)type.GetField("_openingClippingPolygons", Member).GetValue(manager);
            var pieces = new List<List<PointF>>();
            var outline = Points((vp_Polygon)type.GetField("_clippingPolygon", Member).GetValue(manager));
            // The bar spans the full grid width, 200 + 7 · 200 = 1600 on each side of the column
            // centre.
            foreach (var piece in PolygonIntersectsLines.GetLinesInSidePolygon(new PointF(-1600, y), new PointF(1600, y), outline))
            {
                // The first opening cuts each piece; clipOpenings cuts what is left at the other
                // openings and adds the results to pieces.
                var rest = PolygonIntersectsLines.GetLinesOutSidePolygon(piece[0], piece[piece.Count - 1], Points(openings[0]));
                type.GetMethod("clipOpenings", Member).Invoke(manager, new object[] { rest, pieces });
            }
            return pieces;
        }

        /// <summary>
        /// Rounding to three places keeps float noise from the clipping out of the comparisons.
        /// </summary>
        private static float[][] Ends(List<List<PointF>> pieces) =>
            pieces.Select(p => new[] { (float)Math.Round(p[0].X, 3), (float)Math.Round(p[p.Count - 1].X, 3) }).ToArray();

        [Fact]
        public void NoBarOfTheGridCrossesTheOpening()
        {
            // 300 x 200 at x = 600, grown by the covers: 420 to 780, -130 to 130.
            AddOpening(600, 300, 200);

            Assert.Equal(new[] { new[] { -1600f, 420 }, new[] { 780f, 1600 } }, Ends(ClipBarAlongX(0)));
            // At y = 150, above the grown opening's 130, the bar is whole.
            Assert.Equal(new[] { new[] { -1600f, 1600 } }, Ends(ClipBarAlongX(150)));
            foreach (float y in new[] { -120f, -60, 60, 120 })
                Assert.All(ClipBarAlongX(y), p => Assert.True(p[1].X <= 420 || p[0].X >= 780));
        }

        [Fact]
        public void RoundOpeningIsWidenedByTheMeanCover()
        {
            // dy = 0: a circle of diameter 300, radius 150 + 30 around x = 600.
            AddOpening(600, 300, 0);

            var ends = Ends(ClipBarAlongX(0));
            Assert.Equal(2, ends.Length);
            // A radius of 150 + 30 = 180 about x = 600 gives the same 420 to 780 cut at y = 0,
            // compared to whole units.
            Assert.Equal(420, ends[0][1], 0);
            Assert.Equal(780, ends[1][0], 0);
        }

        [Fact]
        public void TwoOpeningsOnOneBarLeaveEachPieceOnce()
        {
            AddOpening(0, 300, 200);
            // The first opening moves to ys = 1000, off the bar, so the first clip leaves the bar
            // whole and only the openings at -600 and 600 cut it.
            position.Geometry.OpeningsList[0].set_ys(Linear.mm, 1000);
            AddOpening(-600, 300, 200);
            AddOpening(600, 300, 200);

            // Each opening grown to ±180 about its centre removes -780 to -420 and 420 to 780, and
            // each remaining piece appears exactly once.
            Assert.Equal(new[] { new[] { -1600f, -780 }, new[] { -420f, 420 }, new[] { 780f, 1600 } }, Ends(ClipBarAlongX(0)));
        }

        [Fact]
        public void GridOptionsAreSavedAndReadWithThePosition()
        {
            var options = position.ReinforcementGridOptions;
            options.NomCx = 25;
            options.ElementOptions.Add(new ReinforcementBasicGridOptions { ReinforcementElementPosition = ReinforcementElementPosition.Above, XDiameter = 10, XDistanceyY = 150, YDiameter = 12, YDistanceyX = 200 });
            options.ElementOptions.Add(new ReinforcementMeshOptions { ReinforcementElementPosition = ReinforcementElementPosition.Below, XMeshType = "Q 257 A/B", Direction = 90 });

            var read = ((HDBPosition)position.Clone()).ReinforcementGridOptions;
            Assert.NotSame(options, read);
            Assert.Equal(25, read.NomCx);
            // NomCy was not set, so it reads back as 30.
            Assert.Equal(30, read.NomCy);
            // The descriptions are built from the element's values: diameters 10 and 12 with
            // distances 150 and 200, and the mesh type name.
            Assert.Equal(new[] { "Legacy Grid: ø10-150; ø12-200", "Matting: Q 257 A/B" }, read.ElementOptions.Select(n => n.ElementType_Description));
            Assert.Equal(ReinforcementElementPosition.Below, read.ElementOptions[1].ReinforcementElementPosition);
            Assert.Equal(90, ((IReinforcementGridMeshOptions)read.ElementOptions[1]).Direction);
        }

        [Fact]
        public void EveryMeshTheDialogOffersIsInTheCatalogue()
        {
            Assert.All(new ReinforcementMeshViewModel().MeshTypes, name => Assert.Contains(ReinforcementGridValues.MeshValues, n => n.MeshName == name));
        }

        [Fact]
        public void DialogEditsACopyAndMovesElementsWithinTheirLayer()
        {
            var upper = new ReinforcementBasicGridOptions { ReinforcementElementPosition = ReinforcementElementPosition.Above, XDiameter = 10 };
            var lower = new ReinforcementSingleStaveOptions { ReinforcementElementPosition = ReinforcementElementPosition.Below };
            var upper2 = new ReinforcementSingleStaveOptions { ReinforcementElementPosition = ReinforcementElementPosition.Above };
            var options = (IReinforcementGridOptions)position.ReinforcementGridOptions.Clone();
            options.ElementOptions.AddRange(new IReinforcementGridElementOptions[] { upper, lower, upper2 });

            var element = new BasicGridViewModel { CurrentOptions = options };
            element.LoadOptions(upper);
            element.Options.XDiameter = 16;
            // LoadOptions works on a copy, so the edit leaves upper at 10 until Apply.
            Assert.Equal(10, upper.XDiameter);
            element.Apply();
            // Apply writes the edited copy into upper's slot.
            Assert.Equal(16, ((IReinforcementGridBasicGridOptions)options.ElementOptions[0]).XDiameter);

            var dialog = new ReinforcementOptionsViewModel { CurrentOptions = options };
            dialog.Move(upper2, -1);
            // A move of -1 stays within the Above layer: upper2 swaps with the edited upper, and
            // lower keeps its place.
            Assert.Equal(new IReinforcementGridElementOptions[] { upper2, lower, element.Options }, options.ElementOptions);
            Assert.Equal(new IReinforcementGridElementOptions[] { upper2, element.Options }, dialog.UpperElements);
        }

        [Fact]
        public void RunCancelledByANewerOneLeavesTheLayerHeightsAlone()
        {
            // The newer run has set the lower layer height to 55; the old worker, cancelled before
            // its run began, must not set it back to the bottom cover.
            var type = typeof(ReinforcementCalculationManager);
            var manager = new ReinforcementCalculationManager(viewController);
            type.GetField("_lowerOffsett", Member).SetValue(manager, 55.0);
            var oldWorker = new System.ComponentModel.BackgroundWorker { WorkerSupportsCancellation = true };
            // Cancellation is requested before DoWork runs, as when a newer run has started.
            oldWorker.CancelAsync();
            var args = new System.ComponentModel.DoWorkEventArgs(new CalculationParameter { Options = position.ReinforcementGridOptions, Results = new ReinforcementGridResults() });

            type.GetMethod("DoWork", Member).Invoke(manager, new object[] { oldWorker, args });

            Assert.True(args.Cancel);
            // DoWork only reports the cancel and leaves _lowerOffsett at 55.
            Assert.Equal(55.0, type.GetField("_lowerOffsett", Member).GetValue(manager));
        }

        [Fact]
        public void RunThatThrewPublishesNothingAndDoesNotThrowOnCompletion()
        {
            // A mesh option whose name is in no catalogue makes DoWork throw; the worker hands the
            // error to RunWorkerCompleted.
            var manager = new ReinforcementCalculationManager(viewController);
            bool calculated = false;
            manager.Calculated += (s, e) => calculated = true;
            // Completed args carrying an error, as the worker passes them on when DoWork throws.
            var args = new System.ComponentModel.RunWorkerCompletedEventArgs(null, new NullReferenceException(), false);

            Assert.Null(Record.Exception(() => typeof(ReinforcementCalculationManager).GetMethod("RunWorkerCompleted", Member).Invoke(manager, new object[] { null, args })));
            Assert.False(calculated);
            // Neither a Calculated event nor results are published for the failed run.
            Assert.Null(manager.Results);
        }
    }
}
