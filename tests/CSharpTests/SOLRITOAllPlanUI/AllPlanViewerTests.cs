using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using SellaVia.ViewGraphic;
using SOLRITO.AllPlan.Contracts;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.AllPlan.UI.Tests
{
    /// <summary>
    /// The graphics of the Allplan model's viewer on the model that the Allplan service reads from
    /// a file made here: a slab of 6 x 4 m, a 400 mm column in its middle and a 300 mm column at
    /// its left edge, each on a point support, and a line support along the lower edge. The
    /// viewer's form needs a display, so the graphics are put, in AllPlanGraphic's order, on a 3D
    /// viewport that draws into a bitmap.
    /// </summary>
    public class AllPlanViewerTests
    {
        private static string Rectangle(double x0, double y0, double x1, double y1) =>
            "<noi:GEO_POINT_LIST_2D>" + string.Concat(new[] { (x0, y0), (x1, y0), (x1, y1), (x0, y1), (x0, y0) }
                .Select(p => $"<noi:POINT x=\"{p.Item1}\" y=\"{p.Item2}\"/>")) + "</noi:GEO_POINT_LIST_2D>";

        private static string Column(double x, double y, double a) =>
            $"<noi:ARCH_COLUMN><noi:GEO_GROUNDPLAN>{Rectangle(x - a / 2, y - a / 2, x + a / 2, y + a / 2)}</noi:GEO_GROUNDPLAN></noi:ARCH_COLUMN>";

        private static string Support(double x, double y, double max, double min) =>
            $"<noi:FEM_POINT_SUPPORT><noi:INSERT_POINT x=\"{x}\" y=\"{y}\"/><noi:FEM_SPRING><noi:FEM_SPRING_STYLE springType=\"e_TRANSLATION_SPRING\">"
            + $"<noi:FEM_REACTION value=\"{max}\"><noi:LOADCASE loadCaseNr=\"1\" type=\"e_MAXMAX\"/></noi:FEM_REACTION>"
            + $"<noi:FEM_REACTION value=\"{min}\"><noi:LOADCASE loadCaseNr=\"2\" type=\"e_MINMIN\"/></noi:FEM_REACTION>"
            + "</noi:FEM_SPRING_STYLE></noi:FEM_SPRING></noi:FEM_POINT_SUPPORT>";

        private static IAllPlanModel LoadModel()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            File.WriteAllText(file, "<noi:DOCUMENT xmlns:noi=\"NOISchema.xsd\"><noi:MODEL_SECTION>"
                + "<noi:ENGINEER_DALNONO_AGENT_POINT><noi:ENGINEER_DALNONO_AGENT_POINT_STYLE><noi:INSERT_POINT x=\"500\" y=\"2000\" z=\"3000\"/>"
                + "</noi:ENGINEER_DALNONO_AGENT_POINT_STYLE></noi:ENGINEER_DALNONO_AGENT_POINT>"
                + $"<noi:ARCH_SLAB><noi:GEO_GROUNDPLAN>{Rectangle(0, 0, 6000, 4000)}</noi:GEO_GROUNDPLAN></noi:ARCH_SLAB>"
                + Column(3000, 2000, 400) + Column(500, 2000, 300)
                + "<noi:FEM_MESH><noi:OWNED_FEM_SUPPORTS>" + Support(3000, 2000, 100, -900) + Support(500, 2000, 420, -380)
                + "<noi:FEM_LINE_SUPPORT><noi:GEOMETRY><noi:GEO_POLYLINE2D><noi:GEO_POINT_LIST_2D><noi:POINT x=\"0\" y=\"0\"/><noi:POINT x=\"2000\" y=\"0\"/>"
                + "</noi:GEO_POINT_LIST_2D></noi:GEO_POLYLINE2D></noi:GEOMETRY><noi:OWNED_FEM_POINT_SUPPORTS>"
                + Support(0, 0, 200, 200) + Support(1000, 0, -600, -600) + Support(2000, 0, 0, 0)
                + "</noi:OWNED_FEM_POINT_SUPPORTS></noi:FEM_LINE_SUPPORT></noi:OWNED_FEM_SUPPORTS></noi:FEM_MESH></noi:MODEL_SECTION></noi:DOCUMENT>");
            var service = (IAllPlanService)ApplicationServices.GetInstance().GetService(typeof(IAllPlanService));
            service.Load(file);
            // The model that the service's core hands to the viewer's provider once it is loaded.
            object core = service.GetType().GetField("allPlanCore", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(service);
            return (IAllPlanModel)core.GetType().GetProperty("Model").GetValue(core);
        }

        private static vp_Viewport3D Draw(Bitmap bitmap, IAllPlanModel model, params AGraphic2D[] graphics)
        {
            var viewport = new vp_Viewport3D();
            viewport.SetPictureControls(bitmap);
            var picture = new vp_Picture(viewport) { BackColor = Color.White };
            foreach (AGraphic2D graphic in graphics)
            {
                picture.Add(graphic);
                graphic.ServiceContainer = ApplicationServices.GetInstance();
                graphic.Model = model;
            }
            picture.Reset();
            viewport.Size(0, 0, bitmap.Width, bitmap.Height, true);
            return viewport;
        }

        private static Color Pixel(Bitmap bitmap, vp_Viewport3D viewport, double x, double y, int dx, int dy)
        {
            var point = new vp_Point(x, y);
            viewport.TransformPoint(point);
            return bitmap.GetPixel((int)point.XDraw + dx, (int)point.YDraw + dy);
        }

        [Fact]
        public void TheModelIsDrawnWithItsColumnsAndTheirLoads()
        {
            var bitmap = new Bitmap(600, 400);
            var loads = new PointLoads();
            vp_Viewport3D viewport = Draw(bitmap, LoadModel(), new Slab2D(), new Column2D(), loads, new AgentPoint2D());

            // Both columns filled orange (beside the load text that starts at their centre), the
            // slab left white.
            Assert.Equal(Color.Orange.ToArgb(), Pixel(bitmap, viewport, 3000, 2000, -10, 10).ToArgb());
            Assert.Equal(Color.Orange.ToArgb(), Pixel(bitmap, viewport, 500, 2000, -8, 8).ToArgb());
            Assert.Equal(Color.White.ToArgb(), Pixel(bitmap, viewport, 4500, 1000, 0, 0).ToArgb());
            // Each support is labelled with the larger of its reactions, read in N and shown in kN.
            Assert.Equal(new[] { (-0.9).ToString("0.00") + " kN", 0.42.ToString("0.00") + " kN" },
                loads.List.OfType<vp_Text>().Select(t => t.Text));
        }

        [Fact]
        public void AGraphicIsDrawnOnlyOnceItHasTheServicesAndTheModel()
        {
            var picture = new vp_Picture(new vp_Viewport3D());
            var columns = new Column2D();
            picture.Add(columns);

            columns.Model = LoadModel();
            Assert.Empty(columns.List);

            columns.ServiceContainer = ApplicationServices.GetInstance();
            Assert.Equal(2, columns.List.OfType<vp_Polygon>().Count());
            Assert.Equal(new RectangleF(350, 1800, 2850, 400), columns.Bounds);
        }

        [Fact]
        public void ALineLoadChangingItsSignIsSplitAtZeroAndColouredBySign()
        {
            var lineLoads = new LineLoads();
            Draw(new Bitmap(600, 400), LoadModel(), new Slab2D(), new Column2D(), lineLoads);

            // 200 N at x = 0 and -600 N at x = 1000 (the last support only closes the line at its
            // end): the value passes zero a quarter of the way, at x = 250.
            Assert.Equal(new[] { (0f, 250f, Color.Blue.ToArgb()), (250f, 1000f, Color.Red.ToArgb()), (1000f, 2000f, Color.Red.ToArgb()) },
                lineLoads.List.OfType<vp_Line>().Where(l => l.Bounds.Width > 0).Select(l => (l.Bounds.X, l.Bounds.Right, l.LineColor.ToArgb())));
            Assert.Equal(new[] { (0.2.ToString("0.00") + " kN", Color.Blue.ToArgb()), ((-0.6).ToString("0.00") + " kN", Color.Red.ToArgb()) },
                lineLoads.List.OfType<vp_Text>().Select(t => (t.Text, t.Color.ToArgb())));
        }
    }
}
