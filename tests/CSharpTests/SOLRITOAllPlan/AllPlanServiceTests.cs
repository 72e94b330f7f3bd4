/*
 * Tests the AllPlan import and write-back end to end on XML model files generated in the temp
 * folder. The helpers build each file from fragments: slab outline, columns, point supports, and
 * an agent point that marks the clicked column. Tests then edit the text by string replacement
 * before loading it. Loading runs either through the IAllPlanService of the shared
 * ApplicationServices instance or directly through assembly types created by reflection. Several
 * tests load into the same data root and view controller, so each one reads the view's model right
 * after its own load.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.AllPlan.Tests
{
    public class AllPlanServiceTests
    {
        /// <summary>
        /// The service is looked up again on each use, so all tests work with whatever instance the
        /// shared application services hold.
        /// </summary>
        private static IAllPlanService Service => (IAllPlanService)ApplicationServices.GetInstance().GetService(typeof(IAllPlanService));

        /// <summary>
        /// Writes the closed outline of an a x b rectangle centred on (x, y) as five points,
        /// repeating the first at the end; for example (500, 2000, 300, 300) runs from (350, 1850)
        /// back to (350, 1850).
        /// </summary>
        private static string Rectangle(double x, double y, double a, double b) =>
            "<noi:GEO_POINT_LIST_2D>" + string.Concat(new[] { (-1, -1), (1, -1), (1, 1), (-1, 1), (-1, -1) }
                .Select(p => $"<noi:POINT x=\"{x + p.Item1 * a / 2}\" y=\"{y + p.Item2 * b / 2}\"/>")) + "</noi:GEO_POINT_LIST_2D>";

        /// <summary>
        /// The square column is written both as a ground-plan outline and as a rectangle geometry
        /// with centre point and zero rotation. Tests also use this exact text as a search key when
        /// they swap a column for a polygon one.
        /// </summary>
        private static string Column(double x, double y, double a) =>
            $"<noi:ARCH_COLUMN><noi:GEO_GROUNDPLAN>{Rectangle(x, y, a, a)}</noi:GEO_GROUNDPLAN><noi:GEOMETRY>"
            + $"<noi:GEO_RECTANGLE2D width=\"{a}\" height=\"{a}\" rotationAngle=\"0\"><noi:POINT x=\"{x}\" y=\"{y}\"/></noi:GEO_RECTANGLE2D></noi:GEOMETRY></noi:ARCH_COLUMN>";

        /// <summary>
        /// A point support at (x, y) carries two reactions: max under load case 1 of type e_MAXMAX
        /// and min under load case 2 of type e_MINMIN.
        /// </summary>
        private static string Support(double x, double y, double max, double min) =>
            $"<noi:FEM_POINT_SUPPORT><noi:INSERT_POINT x=\"{x}\" y=\"{y}\"/><noi:FEM_SPRING><noi:FEM_SPRING_STYLE springType=\"e_TRANSLATION_SPRING\">"
            + $"<noi:FEM_REACTION value=\"{max}\"><noi:LOADCASE loadCaseNr=\"1\" type=\"e_MAXMAX\"/></noi:FEM_REACTION>"
            + $"<noi:FEM_REACTION value=\"{min}\"><noi:LOADCASE loadCaseNr=\"2\" type=\"e_MINMIN\"/></noi:FEM_REACTION>"
            + "</noi:FEM_SPRING_STYLE></noi:FEM_SPRING></noi:FEM_POINT_SUPPORT>";

        /// <summary>
        /// A slab of 6 x 4 m and 250 mm, a 400 mm column in the middle and a 300 mm column 350 mm
        /// from the left edge, each on a point support; the agent point lies on the second column,
        /// and a 200 x 400 mm opening 500 mm to its right.
        /// </summary>
        private static string ModelFile(string storedAttributes = "")
        {
            // A fresh GUID name in the temp folder keeps each test's file apart from the others.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            // The agent point at (500, 2000, 3000) lies on the 300 mm column, and storedAttributes
            // is placed inside the agent point ahead of its style. The slab spans (0, 0) to (6000,
            // 4000) with top offset 250, which is read as h = 250. The opening is centred at
            // (1000, 2000), 500 mm to the right of the clicked column's centre, and material 1 is
            // C30/37.
            File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>"
                + "<noi:DOCUMENT xmlns:noi=\"NOISchema.xsd\" xmlns=\"NOISchema.xsd\" version=\"V17.1\"><noi:MODEL_SECTION>"
                + "<noi:ENGINEER_DALNONO_AGENT_POINT>" + storedAttributes + "<noi:ENGINEER_DALNONO_AGENT_POINT_STYLE><noi:INSERT_POINT x=\"500\" y=\"2000\" z=\"3000\"/>"
                + "</noi:ENGINEER_DALNONO_AGENT_POINT_STYLE></noi:ENGINEER_DALNONO_AGENT_POINT>"
                + $"<noi:ARCH_SLAB><noi:GEO_GROUNDPLAN>{Rectangle(3000, 2000, 6000, 4000)}</noi:GEO_GROUNDPLAN><noi:HEIGHTDEFINITION_STYLE>"
                + "<noi:HEIGHTDEFINITION_TOP_LEVEL><noi:RELATION_TO_PLANE offsetValue=\"250\"/></noi:HEIGHTDEFINITION_TOP_LEVEL>"
                + "<noi:HEIGHTDEFINITION_BOTTOM_LEVEL><noi:RELATION_TO_PLANE offsetValue=\"0\"/></noi:HEIGHTDEFINITION_BOTTOM_LEVEL>"
                + "</noi:HEIGHTDEFINITION_STYLE>"
                + $"<noi:OWNED_OBJECTS><noi:ARCH_SLABOPENING><noi:GEO_GROUNDPLAN>{Rectangle(1000, 2000, 200, 400)}</noi:GEO_GROUNDPLAN></noi:ARCH_SLABOPENING></noi:OWNED_OBJECTS></noi:ARCH_SLAB>"
                + Column(3000, 2000, 400) + Column(500, 2000, 300)
                + "<noi:FEM_MESH><noi:FEM_MESH_STYLE norm=\"eNORM_DIN_1045_1\"><noi:FEM_MATERIAL_SETTINGS materialNr=\"1\" name=\"C30/37\"/></noi:FEM_MESH_STYLE>"
                + "<noi:OWNED_FEM_SUPPORTS>" + Support(3000, 2000, 100, -900) + Support(500, 2000, 420, -380) + "</noi:OWNED_FEM_SUPPORTS></noi:FEM_MESH>"
                + "</noi:MODEL_SECTION></noi:DOCUMENT>");
            return file;
        }

        /// <summary>
        /// Reads the value attribute at the relative path, or null if the path is missing, so a
        /// failed lookup shows up as a null inside the compared arrays rather than as an exception.
        /// </summary>
        private static string Value(XmlNode node, string path) => node.SelectSingleNode(path + "/@value")?.Value;

        /// <summary>
        /// Lays one rail of two anchors at the position of the view and writes it back into the file.
        /// </summary>
        private static void WriteBack(HDBPosition position, string file)
        {
            // One rail at (150, 0) from the column with angle 0, holding one 230 mm element marked
            // HDB-10/125-2/230 with two 10 mm anchors 125 high.
            var cad = new XmlDocument();
            cad.LoadXml("<Position><CAD><StudRailList><StudRail><InsertPointX value=\"150\"/><InsertPointY value=\"0\"/><Angle value=\"0\"/>"
                + "<Element><Marking value=\"HDB-10/125-2/230\"/><DistanceToInsertPoint value=\"0\"/><Length value=\"230\"/>"
                + "<Anchor><Distance value=\"57.5\"/><Diameter value=\"10\"/><Height value=\"125\"/></Anchor>"
                + "<Anchor><Distance value=\"115\"/><Diameter value=\"10\"/><Height value=\"125\"/></Anchor></Element></StudRail></StudRailList></CAD></Position>");
            position.CAD.SetXMLValues(cad.DocumentElement);
            // The command's method also closes the WPF application in Allplan mode, which Mono
            // cannot load: the writer it calls is driven with the service's analysed model.
            const BindingFlags field = BindingFlags.NonPublic | BindingFlags.Instance;
            // The private fields allPlanCore of the service and analysisModel of that core are
            // read by reflection, so renaming either breaks these tests at run time, not at
            // compile time.
            object core = Service.GetType().GetField("allPlanCore", field).GetValue(Service);
            Type writer = core.GetType().Assembly.GetType("SOLRITO.AllPlan.AllPlanSaveXML");
            // The writer is built from the application services and the analysed model, and Save
            // writes into the same file the model was loaded from.
            writer.GetMethod("Save").Invoke(Activator.CreateInstance(writer, ApplicationServices.GetInstance(), core.GetType().GetField("analysisModel", field).GetValue(core)), new object[] { file });
        }

        [Fact]
        public void TheClickedOfTwoColumnsBecomesThePositionOfTheProjectDocument()
        {
            var doc = new XmlDocument();
            doc.LoadXml(Service.Load(ModelFile()));

            // Single requires exactly one calculation although the file holds two columns; only
            // the column under the agent point becomes a position.
            var position = doc.SelectNodes("DOCUMENT/CALCULATION_LIST/SOLRITO_CALCULATION").Cast<XmlNode>().Single();
            Assert.Equal("HDB + DIN 1045-1", Value(position, "Common/DesignCode"));
            // At the left edge only: unit case 3, the edge 500 - 300 / 2 = 350 mm from the face.
            Assert.Equal("3", Value(position, "Common/UnitCase"));
            // The other slab edges are 1850 mm or more from the column faces and are not flagged,
            // and e stays 0.
            Assert.Equal(new[] { "300", "300", "350", "0", "True", "False", "False", "False" },
                new[] { "a", "b", "c", "e", "isEdL", "isEdR", "isEdO", "isEdU" }.Select(n => Value(position, "Geometry/Column/" + n)));
            // dm = h - max(cu + 15, 30) = 250 - 30; the concrete name gets a space after its letter.
            Assert.Equal(new[] { "250", "220", "C 30/37" }, new[] { "h", "Dm", "Concrete" }.Select(n => Value(position, "Geometry/Slab/" + n)));
            // Only the support inside the clicked column counts: max(|420|, |-380|).
            Assert.Equal("420", Value(position, "Loads/Static/VEd"));
        }

        [Fact]
        public void TheConcreteIsTheMaterialOfTheSlabElements()
        {
            string file = ModelFile();
            string element = $"<noi:FEM_SLAB_ELEMENT><noi:GEOMETRY><noi:GEO_POLYLINE2D>{Rectangle(5000, 500, 1000, 1000)}</noi:GEO_POLYLINE2D></noi:GEOMETRY>"
                + "<noi:FEM_SLAB_ELEMENT_STYLE depth=\"250\"><noi:FEM_ELEMENT_STYLE materialNr=\"2\"/></noi:FEM_SLAB_ELEMENT_STYLE></noi:FEM_SLAB_ELEMENT>";
            // Material 1 is renamed C25/30 and a material 2, C35/45, is added. Two slab elements
            // of material 2, 1000 mm squares centred at (5000, 500) and 250 deep, are inserted
            // ahead of the supports.
            File.WriteAllText(file, File.ReadAllText(file)
                .Replace("name=\"C30/37\"/>", "name=\"C25/30\"/><noi:FEM_MATERIAL_SETTINGS materialNr=\"2\" name=\"C35/45\"/>")
                .Replace("<noi:OWNED_FEM_SUPPORTS>", "<noi:OWNED_FEM_ELEMENTS>" + element + element + "</noi:OWNED_FEM_ELEMENTS><noi:OWNED_FEM_SUPPORTS>"));

            var doc = new XmlDocument();
            doc.LoadXml(Service.Load(file));

            // Both elements are of material 2, not of the first material in the list.
            Assert.Equal("C 35/45", Value(doc.SelectSingleNode("DOCUMENT/CALCULATION_LIST/SOLRITO_CALCULATION"), "Geometry/Slab/Concrete"));
        }

        [Fact]
        public void TheProgramOpensTheModelAsThePositionOfTheClickedColumn()
        {
            var services = ApplicationServices.GetInstance();
            // Data root and view controller come from the shared ApplicationServices instance, and
            // the asserts below read the view's model right after this load.
            var data = (HdbData)((IDataElementService)services.GetService(typeof(IDataElementService))).Root;
            data.Load(ModelFile());

            // The view shows a copy of the position the document holds, with 015's values.
            var position = (HDBPosition)((IViewController)services.GetService(typeof(IViewController))).Model;
            Assert.Same(data.SelectedElement, data.RootComponent.List.Single());
            // c is 350, the distance from the left face to the slab edge, which matches isEdL and
            // unit case 3.
            Assert.Equal(new[] { 300.0, 350.0 }, new[] { position.Geometry.Column.get_a(Linear.mm), position.Geometry.Column.get_c(Linear.mm) });
            Assert.True(position.Geometry.Column.IsEdgeLeft);
            Assert.Equal(3, position.Common.UnitCase);
            Assert.Equal(new[] { 250.0, 220.0 }, new[] { position.Geometry.Slab.h.get_Value(Linear.mm), position.Geometry.Slab.dm.get_Value(Linear.mm) });
            Assert.Equal(420, position.Loads.StaticLoad.get_VEd(Pointload.kN));
            // The opening about the column's centre.
            var opening = position.Geometry.OpeningsList.Single();
            // The opening centred at (1000, 2000) is given relative to the column centre (500,
            // 2000): xs 500 and ys 0, with its 200 x 400 size unchanged.
            Assert.Equal(new[] { 500.0, 0, 200, 400 }, new[] { opening.get_xs(Linear.mm), opening.get_ys(Linear.mm), opening.get_dx(Linear.mm), opening.get_dy(Linear.mm) });
        }

        [Fact]
        public void TheDesignWrittenBackOpensAgainWithItsRails()
        {
            var services = ApplicationServices.GetInstance();
            var data = (HdbData)((IDataElementService)services.GetService(typeof(IDataElementService))).Root;
            var viewController = (IViewController)services.GetService(typeof(IViewController));
            string file = ModelFile();
            data.Load(file);
            var position = (HDBPosition)viewController.Model;
            // Text and VEd are changed before the write-back so the reload can be told apart from
            // a fresh analysis of the file, which gives 420 and no text.
            position.Text = "P7";
            position.Loads.StaticLoad.set_VEd(Pointload.kN, 500);
            WriteBack(position, file);

            // Started from Allplan again, the program opens the design stored beside the rails.
            data.Load(file);
            position = (HDBPosition)viewController.Model;
            Assert.Equal(new[] { "P7", "HDB-10/125-2/230" }, new[] { position.Text, position.CAD.StudRailList[0].Elements[0].Marking });
            Assert.Equal(500, position.Loads.StaticLoad.get_VEd(Pointload.kN));
            Assert.Equal(300, position.Geometry.Column.get_a(Linear.mm));
        }

        [Fact]
        public void TheRailsOfThePositionAreWrittenBackAtTheClickedColumn()
        {
            string file = ModelFile();
            Service.Load(file);
            var position = (HDBPosition)((IViewController)ApplicationServices.GetInstance().GetService(typeof(IViewController))).Model;
            position.Geometry.Slab.Co.set_Value(Linear.mm, 30);
            var rails = position.CAD.StudRailList;
            Assert.True(Service.Save.CanExecute(null));
            WriteBack(position, file);
            // WriteBack loads its own rail into the CAD data, so the list read beforehand is
            // assigned back to the shared view model.
            position.CAD.StudRailList = rails;

            var doc = new XmlDocument();
            doc.Load(file);
            var ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("noi", "NOISchema.xsd");
            var rail = doc.SelectSingleNode("//noi:ENGINEER_DALNONO_AGENT_POINT/noi:OWNED_BI_ELEMENTS/noi:BIE_MACROCATALOGREFERENCE", ns);
            Assert.Equal("auf Anfrage HDB - SK", rail.SelectSingleNode("noi:BIE_MACROCATALOGREFERENCE_STYLE/@articleCode", ns).Value);
            // Column centre (500, 2000) plus the insert point (150, 0); placed up, so the rail hangs
            // from z = 3000 - co 30 by its anchor height 125.
            var matrix = rail.SelectSingleNode("noi:BIE_MACROCATALOGREFERENCE_STYLE/noi:GEO_MATRIX_4X4", ns);
            Assert.Equal(new[] { "650", "2000", "2845" }, new[] { "m14", "m24", "m34" }.Select(n => matrix.Attributes[n].Value));
            var parameters = rail.SelectNodes("noi:BIE_MACROCATALOGREFERENCE_STYLE/noi:PARAMETERS/noi:PARAMETER", ns).Cast<XmlNode>()
                .ToDictionary(n => n.Attributes["name"].Value, n => n.Attributes["value"].Value);
            // The parameter names are matched exactly as written, including the trailing space of
            // the spacing name. The first anchor sits 57.5 from the start and the second 115 after
            // it, at 172.5, leaving 230 - 172.5 = 57.5 at the end of the 230 mm element.
            Assert.Equal("2", parameters["Anker pro Element"]);
            Assert.Equal("57.5", parameters["Überstand Anfang"]);
            Assert.Equal("115", parameters["Ankerabstand 1 "]);
            Assert.Equal("57.5", parameters["Überstand Ende"]);
            // The design is kept beside the rails for the next start from Allplan.
            Assert.Contains("HDB-10/125-2/230", doc.SelectSingleNode("//noi:FREEATTRIBUTES_SET/noi:ATTRIBUTE_STRING_TYPE[@nr='1039']/@value", ns).Value);
        }

        [Fact]
        public void TheDesignStoredInTheFileIsTakenAgainUnlessTheUserDeclines()
        {
            // The design a save left in attributes 1039, 1041, ... with single quotes.
            string file = ModelFile("<noi:FREEATTRIBUTES_STYLE><noi:FREEATTRIBUTES_SET>"
                + "<noi:ATTRIBUTE_STRING_TYPE nr=\"1039\" value=\"&lt;DOCUMENT&gt;&lt;HEADER&gt;&lt;Version HDB='11.41.0.2'/&gt;&lt;/HEADER&gt;&lt;CALCULATION_LIST&gt;\"/>"
                + "<noi:ATTRIBUTE_STRING_TYPE nr=\"1041\" value=\"&lt;HDBPosition Text='P7'/&gt;&lt;/CALCULATION_LIST&gt;&lt;/DOCUMENT&gt;\"/>"
                + "</noi:FREEATTRIBUTES_SET></noi:FREEATTRIBUTES_STYLE>");

            // The values of attributes 1039 and 1041 are joined into one document, which comes
            // back with double-quoted attributes in place of an analysis of the model.
            Assert.Equal("<DOCUMENT><HEADER><Version HDB=\"11.41.0.2\"/></HEADER><CALCULATION_LIST><HDBPosition Text=\"P7\"/></CALCULATION_LIST></DOCUMENT>", Service.Load(file));

            // The handler answers No only to the AskToUseLastData request. With that answer Load
            // analyses the model instead, and the result holds a SOLRITO_CALCULATION.
            IRequesting.RequestingEventHandler decline = (sender, e) =>
            {
                if (e.Request.ID == eRequesting.AskToUseLastData.ToString())
                    ((IParameterRequest<YesNoRequest>)e.Request).Answer = YesNoRequest.No;
            };
            Service.Requesting += decline;
            string analysed = Service.Load(file);
            // The handler is removed again because the service instance is shared with the other
            // tests.
            Service.Requesting -= decline;
            Assert.Contains("<SOLRITO_CALCULATION>", analysed);
        }

        /// <summary>
        /// Writes a column as a polygon: the outline is given as the ground plan and again inside
        /// the polygon geometry, followed by the point (x, y).
        /// </summary>
        private static string PolygonColumn(string outline, double x, double y) =>
            $"<noi:ARCH_COLUMN><noi:GEO_GROUNDPLAN>{outline}</noi:GEO_GROUNDPLAN><noi:GEOMETRY>"
            + $"<noi:GEO_POLYGON2D>{outline}<noi:POINT x=\"{x}\" y=\"{y}\"/></noi:GEO_POLYGON2D></noi:GEOMETRY></noi:ARCH_COLUMN>";

        [Fact]
        public void ATriangularPolygonColumnBesideTheClickedOneIsRead()
        {
            string file = ModelFile();
            string triangle = "<noi:GEO_POINT_LIST_2D><noi:POINT x=\"2800\" y=\"1800\"/><noi:POINT x=\"3200\" y=\"1800\"/>"
                + "<noi:POINT x=\"3000\" y=\"2200\"/><noi:POINT x=\"2800\" y=\"1800\"/></noi:GEO_POINT_LIST_2D>";
            // The 400 mm column at the slab centre becomes a triangle with its base from 2800 to
            // 3200 at y = 1800 and its apex at (3000, 2200). Its point (3000, 1933) is the
            // centroid, (1800 + 1800 + 2200) / 3, rounded down. The clicked 300 mm column must
            // still read as before.
            File.WriteAllText(file, File.ReadAllText(file).Replace(Column(3000, 2000, 400), PolygonColumn(triangle, 3000, 1933)));

            var doc = new XmlDocument();
            doc.LoadXml(Service.Load(file));

            var position = doc.SelectSingleNode("DOCUMENT/CALCULATION_LIST/SOLRITO_CALCULATION");
            Assert.Equal(new[] { "300", "300", "350" }, new[] { "a", "b", "c" }.Select(n => Value(position, "Geometry/Column/" + n)));
        }

        [Fact]
        public void AClickedPolygonColumnTakesThePositiveSizeOfItsOutline()
        {
            string file = ModelFile();
            // The clicked column itself becomes a polygon with the same 300 mm square outline,
            // whose points run counter-clockwise from (350, 1850).
            File.WriteAllText(file, File.ReadAllText(file).Replace(Column(500, 2000, 300), PolygonColumn(Rectangle(500, 2000, 300, 300), 500, 2000)));

            var doc = new XmlDocument();
            doc.LoadXml(Service.Load(file));

            // Read like the rectangular column: at the left edge, 500 - 300 / 2 = 350 mm from the face.
            var position = doc.SelectSingleNode("DOCUMENT/CALCULATION_LIST/SOLRITO_CALCULATION");
            Assert.Equal(new[] { "300", "300", "350", "True" }, new[] { "a", "b", "c", "isEdL" }.Select(n => Value(position, "Geometry/Column/" + n)));
        }

        [Fact]
        public void ASlantedSlabEdgeToTheUpperRightMakesTheClickedColumnACornerColumn()
        {
            // The slab's right edge runs from (6000, 0) to (2000, 4000), 300 mm right of and above
            // the upper right corner of the 400 mm column at (3000, 2000), which is clicked.
            string file = ModelFile();
            string slab = "<noi:GEO_POINT_LIST_2D>" + string.Concat(new[] { (0, 0), (6000, 0), (2000, 4000), (0, 4000), (0, 0) }
                .Select(p => $"<noi:POINT x=\"{p.Item1}\" y=\"{p.Item2}\"/>")) + "</noi:GEO_POINT_LIST_2D>";
            // Both the slab outline and the agent point are replaced by exact string matches, so
            // these replacements depend on how ModelFile formats those fragments.
            File.WriteAllText(file, File.ReadAllText(file).Replace(Rectangle(3000, 2000, 6000, 4000), slab)
                .Replace("<noi:INSERT_POINT x=\"500\" y=\"2000\" z=\"3000\"/>", "<noi:INSERT_POINT x=\"3000\" y=\"2000\" z=\"3000\"/>"));

            var doc = new XmlDocument();
            doc.LoadXml(Service.Load(file));

            var position = doc.SelectSingleNode("DOCUMENT/CALCULATION_LIST/SOLRITO_CALCULATION");
            Assert.Equal("4", Value(position, "Common/UnitCase"));
            Assert.Equal(new[] { "400", "300", "300", "False", "True", "True", "False" },
                new[] { "a", "c", "e", "isEdL", "isEdR", "isEdO", "isEdU" }.Select(n => Value(position, "Geometry/Column/" + n)));
        }

        /// <summary>
        /// Finds a type by name in the assembly that defines IAllPlanModel; Assembly.GetType
        /// returns null for an unknown name.
        /// </summary>
        private static Type AllPlanType(string name) => typeof(SOLRITO.AllPlan.Contracts.IAllPlanModel).Assembly.GetType("SOLRITO.AllPlan." + name);

        [Fact]
        public void EveryPointSupportOfTheFirstLineSupportTakesPartInTheLargestLineLoad()
        {
            string file = ModelFile();
            // A line support from (0, 0) to (2000, 0) owns three point supports with maxima 100,
            // 700 and 90, and it is added after the file's other supports.
            string line = "<noi:FEM_LINE_SUPPORT><noi:GEOMETRY><noi:GEO_POLYLINE2D><noi:GEO_POINT_LIST_2D><noi:POINT x=\"0\" y=\"0\"/><noi:POINT x=\"2000\" y=\"0\"/>"
                + "</noi:GEO_POINT_LIST_2D></noi:GEO_POLYLINE2D></noi:GEOMETRY><noi:OWNED_FEM_POINT_SUPPORTS>"
                + Support(0, 0, 100, -50) + Support(1000, 0, 700, -80) + Support(2000, 0, 90, -60) + "</noi:OWNED_FEM_POINT_SUPPORTS></noi:FEM_LINE_SUPPORT>";
            File.WriteAllText(file, File.ReadAllText(file).Replace("</noi:OWNED_FEM_SUPPORTS>", line + "</noi:OWNED_FEM_SUPPORTS>"));

            Type loader = AllPlanType("AllPlanLoadXML");
            // The true argument lets Activator use a non-public parameterless constructor, and
            // Load is called with the file path.
            var model = (SOLRITO.AllPlan.Contracts.IAllPlanModel)loader.GetMethod("Load").Invoke(Activator.CreateInstance(loader, true), new object[] { file });

            Assert.Equal(700, model.MaxLineLoad);
        }

        [Fact]
        public void ALineSupportShorterThanTheEffectiveWidthGivesTheMeanOfItsPoints()
        {
            // The line load ends at x = 1000. Three point loads with maxima 100, 200 and 300 at x
            // = 0, 500 and 1000 are added to it, each created by reflection with non-public
            // constructors allowed.
            var load = (SOLRITO.AllPlan.Contracts.IXML_LineLoad)Activator.CreateInstance(AllPlanType("XML_LineLoad"), true);
            load.EndPoint.X = 1000;
            foreach (var (x, max) in new[] { (0.0, 100.0), (500.0, 200.0), (1000.0, 300.0) })
            {
                object point = Activator.CreateInstance(AllPlanType("XML_PointLoad"), true);
                // AddLoad takes the value, the load case number as text and the load type, in the
                // same form as the FEM_REACTION attributes of a file.
                point.GetType().GetMethod("AddLoad").Invoke(point, new object[] { max, "1", "e_MAXMAX" });
                ((SOLRITO.AllPlan.Contracts.IXML_PointLoad)point).Point.X = x;
                load.PointLoads.Add((SOLRITO.AllPlan.Contracts.IXML_PointLoad)point);
            }

            // b_eff 2000 mm reaches past the line's end: the mean 200 of its points over 2 m.
            load.GetType().GetMethod("LoadCalculation").Invoke(load, new object[] { load.StartPoint, 2000.0 });
            Assert.Equal(new[] { 0.4, 0.4 }, new[] { load.AbsValue_Averange, load.AbsValue_Triangle }.Select(v => Math.Round(v, 9)));
        }

        [Fact]
        public void TheFirstSlabEdgeOfACircleColumnOffItsAxesBecomesItsTopSide()
        {
            var column = (SOLRITO.AllPlan.Contracts.IXML_Column)Activator.CreateInstance(AllPlanType("XML_Column"), true);
            Type type = column.GetType();
            // Typ is set by parsing the name Circle against the property's own enum type, found
            // through reflection.
            type.GetProperty("Typ").SetValue(column, Enum.Parse(type.GetProperty("Typ").PropertyType, "Circle"));
            type.GetProperty("Radius").SetValue(column, 200.0);
            type.GetProperty("LimitMargin").SetValue(column, 1000.0);

            // The edge's foot point lies 500 mm from the centre at 45 degrees.
            type.GetMethod("SetMarginCircle").Invoke(column, new object[] { new SellaVia.Math.PointD(500 / Math.Sqrt(2), 500 / Math.Sqrt(2)) });

            // The foot point at 45 degrees gives a rotation of 7π/4, which is -45 degrees. Rb is
            // the gap between the column face and the edge, 500 - 200 = 300.
            Assert.Equal(7 * Math.PI / 4, (double)type.GetProperty("RotationAngle").GetValue(column), 9);
            Assert.Equal("--X-", (string)type.GetProperty("Border").GetValue(column));
            Assert.Equal(300, (double)type.GetProperty("Rb").GetValue(column));
        }

        [Fact]
        public void AClearedColumnTakesNewPointsAndFindsItsCentreInside()
        {
            var column = (SOLRITO.AllPlan.Contracts.IXML_Column)Activator.CreateInstance(AllPlanType("XML_Column"), true);
            column.GetType().GetMethod("Clear").Invoke(column, null);

            // A rectangle column 400 x 400 mm around the origin.
            column.Points.AddRange(new[] { (-200, -200), (200, -200), (200, 200), (-200, 200) }.Select(p => new SellaVia.Math.PointD(p.Item1, p.Item2)));

            Assert.True((bool)column.GetType().GetMethod("Point_In").Invoke(column, new object[] { new SellaVia.Math.PointD(0, 0) }));
        }

        [Fact]
        public void AFileWithoutModelSectionIsNotLoaded()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            // The file is a valid noi document with only a version element, and Load returns an
            // empty string for it instead of throwing.
            File.WriteAllText(file, "<noi:DOCUMENT xmlns:noi=\"NOISchema.xsd\"><noi:VERSION info_1=\"2011\"/></noi:DOCUMENT>");

            Assert.Equal(string.Empty, Service.Load(file));
        }
    }
}
