Imports System.Reflection
Imports System.Xml
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' The rails the arrangement places after a calculation, in the program's own container (every
    ''' service of the folder, as the program finds them at start): what the project keeps of a
    ''' position and what the lists and exports read.
    ''' </summary>
    Public Class ArrangedRailsTests

        <Fact>
        Public Sub ACalculatedPositionAppliedToTheProjectIsCountedInThePartsList()
            Dim services = ApplicationServices.GetInstance()
            Dim controller = DirectCast(services.GetService(GetType(IViewController)), ViewController)
            ' 043's New: the data emptied, then a new position (not the one a test before left).
            controller.Root.Clear()
            controller.Clear()
            ' Two pieces of an inner column 400 x 400 mm, h = 250 mm, d = 200 mm, C30/37, rho = 1.0 %,
            ' VEd = 600 kN, load increase 10 %, EC2 with the German annex.
            Dim position = DirectCast(controller.Model, HDBPosition)
            position.Text = "P1"
            position.Common.Count = 2
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400 : position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.LX(Linear.mm) = 6000 : position.Geometry.Slab.LY(Linear.mm) = 6000
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = "EC2D"
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString("EC2D")
            DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService).Start()
            ' Apply, as the input page does: the project keeps a copy of the position.
            controller.Add(position)

            ' The wizard's view model without its window: the tree ticks the position, Finish makes the list.
            Dim service = DirectCast(services.GetService(GetType(IPartsListManager)), IPartsListManager)
            DirectCast(service.GetType().GetProperty("Positions").GetValue(service), List(Of IPosition)).Clear()
            Dim wizard = service.GetType().Assembly.GetType("SOLRITO.PartsList.ViewModel.PartsListWizardViewModel")
            wizard.GetMethod("Finish").Invoke(Activator.CreateInstance(wizard, New Object() {Nothing}), New Object() {SOLRITO.OrderList.EWizardResult.Print})

            ' A12: twelve rails of one element 12/195-2/280 each, for two pieces.
            Dim line = Assert.Single(service.PartsListy.PartsListSinglePositionsList)
            Assert.Equal({"P1", "12/195-2/280"}, {line.Position, line.Description})
            Assert.Equal(24, line.CombinationsPerPositionTotal)
            Assert.Equal(24, Assert.Single(service.PartsListy.PartsListSumOfPositionsList).CombinationsSumTotal)
        End Sub

        ''' <summary>
        ''' An Allplan model: a slab 6 x 4 m of height h on a square column at (3000, 2000) carrying the
        ''' load in kN, DIN 1045-1, C30/37, with the given reinforcement settings; the agent point lies on
        ''' the column, 3000 mm up.
        ''' </summary>
        Private Shared Function AllplanModel(h As Integer, column As Integer, load As Integer, reinforcement As String) As String
            Dim square = Function(x As Double, y As Double, a As Double, b As Double) "<noi:GEO_POINT_LIST_2D>" & String.Concat({(-1, -1), (1, -1), (1, 1), (-1, 1), (-1, -1)}.Select(Function(p) $"<noi:POINT x=""{x + p.Item1 * a / 2}"" y=""{y + p.Item2 * b / 2}""/>")) & "</noi:GEO_POINT_LIST_2D>"
            Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
            IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""ISO-8859-1""?><noi:DOCUMENT xmlns:noi=""NOISchema.xsd"" xmlns=""NOISchema.xsd"" version=""V17.1""><noi:MODEL_SECTION>" &
                "<noi:ENGINEER_DALNONO_AGENT_POINT><noi:ENGINEER_DALNONO_AGENT_POINT_STYLE><noi:INSERT_POINT x=""3000"" y=""2000"" z=""3000""/></noi:ENGINEER_DALNONO_AGENT_POINT_STYLE></noi:ENGINEER_DALNONO_AGENT_POINT>" &
                $"<noi:ARCH_SLAB><noi:GEO_GROUNDPLAN>{square(3000, 2000, 6000, 4000)}</noi:GEO_GROUNDPLAN><noi:HEIGHTDEFINITION_STYLE>" &
                $"<noi:HEIGHTDEFINITION_TOP_LEVEL><noi:RELATION_TO_PLANE offsetValue=""{h}""/></noi:HEIGHTDEFINITION_TOP_LEVEL><noi:HEIGHTDEFINITION_BOTTOM_LEVEL><noi:RELATION_TO_PLANE offsetValue=""0""/></noi:HEIGHTDEFINITION_BOTTOM_LEVEL></noi:HEIGHTDEFINITION_STYLE></noi:ARCH_SLAB>" &
                $"<noi:ARCH_COLUMN><noi:GEO_GROUNDPLAN>{square(3000, 2000, column, column)}</noi:GEO_GROUNDPLAN><noi:GEOMETRY><noi:GEO_RECTANGLE2D width=""{column}"" height=""{column}"" rotationAngle=""0""><noi:POINT x=""3000"" y=""2000""/></noi:GEO_RECTANGLE2D></noi:GEOMETRY></noi:ARCH_COLUMN>" &
                $"<noi:FEM_MESH><noi:FEM_MESH_STYLE norm=""eNORM_DIN_1045_1""><noi:FEM_MATERIAL_SETTINGS materialNr=""1"" name=""C30/37""/>{reinforcement}</noi:FEM_MESH_STYLE><noi:OWNED_FEM_SUPPORTS><noi:FEM_POINT_SUPPORT><noi:INSERT_POINT x=""3000"" y=""2000""/>" &
                $"<noi:FEM_SPRING><noi:FEM_SPRING_STYLE springType=""e_TRANSLATION_SPRING""><noi:FEM_REACTION value=""{load}""><noi:LOADCASE loadCaseNr=""1"" type=""e_MAXMAX""/></noi:FEM_REACTION></noi:FEM_SPRING_STYLE></noi:FEM_SPRING>" &
                "</noi:FEM_POINT_SUPPORT></noi:OWNED_FEM_SUPPORTS></noi:FEM_MESH></noi:MODEL_SECTION></noi:DOCUMENT>")
            Return file
        End Function

        <Fact>
        Public Sub TheAllplanWriteBackOfACalculatedPositionHoldsItsRails()
            ' A slab of 250 mm on a 400 mm column carrying 900 kN, its tensile reinforcement 30 mm from
            ' the top and 25 mm from the bottom, so d = 250 - (25 + 15) = 210 mm.
            Dim file = AllplanModel(250, 400, 900, "<noi:FEM_REINFORCEMENT_SETTINGS reinfRegionNr=""1"" distTensileReinfXsiT=""30"" distTensileReinfEtaT=""30"" distTensileReinfXsiB=""25"" distTensileReinfEtaB=""25""/>")
            Dim services = ApplicationServices.GetInstance()
            ' Opened, its position is selected and calculated.
            DirectCast(services.GetService(GetType(IViewController)), ViewController).Root.Load(file)

            ' The writer that the Save command's core runs (the core's catch shows a WPF message box,
            ' which Mono cannot load), on the core's analysed model.
            Const Field = BindingFlags.NonPublic Or BindingFlags.Instance
            Dim core = services.GetService(GetType(IAllPlanService)).GetType().GetField("allPlanCore", Field).GetValue(services.GetService(GetType(IAllPlanService)))
            Dim writer = core.GetType().Assembly.GetType("SOLRITO.AllPlan.AllPlanSaveXML")
            writer.GetMethod("Save").Invoke(Activator.CreateInstance(writer, services, core.GetType().GetField("analysisModel", Field).GetValue(core)), New Object() {file})

            Dim doc As New XmlDocument
            doc.Load(file)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("noi", "NOISchema.xsd")
            Dim rails = doc.SelectNodes("//noi:ENGINEER_DALNONO_AGENT_POINT/noi:OWNED_BI_ELEMENTS/noi:BIE_MACROCATALOGREFERENCE/noi:BIE_MACROCATALOGREFERENCE_STYLE", ns).Cast(Of XmlNode)()
            ' A12 about the column centre: two rails per side 100 mm off its axes and one per corner,
            ' each hanging from z = 3000 - co 30 by its anchor height 195 mm, with three anchors.
            Assert.Equal({"3200,2100", "3200,2200", "3100,2200", "2900,2200", "2800,2200", "2800,2100", "2800,1900", "2800,1800", "2900,1800", "3100,1800", "3200,1800", "3200,1900"},
                         rails.Select(Function(n) n("noi:GEO_MATRIX_4X4").Attributes("m14").Value & "," & n("noi:GEO_MATRIX_4X4").Attributes("m24").Value))
            Assert.All(rails, Sub(n) Assert.Equal("2775", n("noi:GEO_MATRIX_4X4").Attributes("m34").Value))
            Assert.All(rails, Sub(n) Assert.Equal("3", n.SelectSingleNode("noi:PARAMETERS/noi:PARAMETER[@name='Anker pro Element']/@value", ns).Value))
        End Sub

        <Fact>
        Public Sub AnAllplanModelWithoutReinforcementIsRefusedByTheValidationWithItsMessage()
            ' A slab of 280 mm on a 450 mm column carrying 910 kN, without reinforcement settings:
            ' d = h - max(cu + 15, 30) = 250 mm, and the position keeps its cover co = 30 mm.
            Dim services = ApplicationServices.GetInstance()
            Dim controller = DirectCast(services.GetService(GetType(IViewController)), ViewController)
            controller.Root.Load(AllplanModel(280, 450, 910, String.Empty))

            ' dm reaches h - co, which the validation refuses with its message on dm against h and
            ' against co: the calculation does not run, and the position has no results.
            Dim position = DirectCast(controller.Model, HDBPosition)
            Assert.Equal({280.0, 250.0, 30.0}, {position.Geometry.Slab.h(Linear.mm), position.Geometry.Slab.dm(Linear.mm), position.Geometry.Slab.Co(Linear.mm)})
            Dim validation = DirectCast(services.GetService(GetType(IValidationService)), IValidationService)
            Assert.Equal({"Slab.dm Slab.co", "Slab.dm Slab.h"}, validation.Messages.Where(Function(m) m.Type = EValidationType.Error).Select(Function(m) m.PropertyName & " " & m.DepencyProperty).OrderBy(Function(t) t))
            Assert.Null(position.Results)
        End Sub

    End Class

End Namespace
