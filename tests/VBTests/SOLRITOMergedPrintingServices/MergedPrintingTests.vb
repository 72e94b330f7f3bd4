Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports VBTests.SOLRITOPrintingTests
Imports Xunit

Namespace SOLRITOMergedPrintingServicesTests

    ''' <summary>
    ''' Two ETA positions printed short into one document by the printing object of a merged run
    ''' (028), handed over as its controller does: each is set as the model and calculated, then
    ''' given to the printing object, whose page handler draws its pages with the printing service.
    ''' The handler's wait for the next position pumps WPF's dispatcher, which Mono lacks: the test
    ''' marks the position as printing instead. (In the C# test project the program's container
    ''' would then also hold the printing and calculation services, whose WPF preview and hooks the
    ''' tests there do not expect: this test runs with the other printing tests.)
    ''' </summary>
    Public Class MergedPrintingTests

        <Fact>
        Public Sub TwoPositionsArePrintedIntoOneDocument()
            ' The domain returned here is the one that PrintMerged fills. Its "pages" and "more"
            ' data are read back, and Finally unloads it even when an assertion fails.
            Dim domain = ProgramDomain.Run(AddressOf PrintMerged)
            Try
                ' Only notices beginning with "Printing" are kept, so this array says each
                ' position was announced once, P1 before P2.
                Assert.Equal({"Printing PositionP1", "Printing PositionP2"}, DirectCast(domain.GetData("pages"), String()))
                ' The page event kept from the last pass must report no further pages once the
                ' position flagged as the last one is printed.
                Assert.False(CBool(domain.GetData("more")))
            Finally
                AppDomain.Unload(domain)
            End Try
        End Sub

        <Fact>
        Public Sub APrintRunAfterACancelEndsWithoutWaitingForAPosition()
            Dim domain = ProgramDomain.Run(AddressOf PrintAfterCancel)
            Try
                ' A cancelled printing object, printed again without a run, must end its single
                ' page with HasMorePages False.
                Assert.False(CBool(domain.GetData("more")))
            Finally
                AppDomain.Unload(domain)
            End Try
        End Sub

        <Fact>
        Public Sub MergedPrintingServiceIsFoundByTheProgram()
            ' The program's shared instance resolves the contract. The type is compared by its
            ' full name, so this test needs no reference to the merged printing assembly.
            Dim service = ApplicationServices.GetInstance().GetService(GetType(IMergedPrintingService))
            Assert.Equal("SOLRITO.MergedPrinting.Services.MergedPrintingService", service.GetType().FullName)
        End Sub

        Public Shared Sub PrintMerged()
            ' The culture is fixed so that the reported texts compared above do not depend on the
            ' machine running the test.
            Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo("en-GB")
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Extended.VarNameService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, GetType(SOLRITO.Graphic2D.GeoPlan).Assembly, Assembly.Load("SOLRITOValidation"),
                                   GetType(SOLRITO.Printing.PrintingFactory).Assembly, Assembly.Load("SOLRITOMergedPrintingServices")})
            Dim printing = DirectCast(services.GetService(GetType(IPrintingService)), IPrintingService)
            ' False selects short printing for both positions.
            printing.Options.LongPrinting = False

            ' Non-public instance members are needed for the printing object's properties and for
            ' PrintDocument's protected OnBeginPrint and OnPrintPage.
            Const Member = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
            ' The "+" in the type name addresses PrintingObject nested inside
            ' MergedPrintingService, loaded from its assembly by name.
            Dim run = Activator.CreateInstance(Type.GetType("SOLRITO.MergedPrinting.Services.MergedPrintingService+PrintingObject, SOLRITOMergedPrintingServices"))
            Dim runType = run.GetType()
            runType.GetProperty("ServiceContainer", Member).SetValue(run, services)
            runType.GetProperty("PrintOptions", Member).SetValue(run, printing.Options)
            Dim pages As New List(Of String)
            ' Every InformationChanged notice is recorded. The filter to "Printing" texts happens
            ' only when the results are stored.
            runType.GetEvent("InformationChanged").AddEventHandler(run, New NotifyInformationEventHandler(Sub(sender, e) pages.Add(e.Info)))
            Dim document = DirectCast(runType.GetProperty("PrintDocument").GetValue(run), PrintDocument)
            ' Raising BeginPrint directly starts the document as a print job would, with no
            ' printer attached. It must come before the first OnPrintPage.
            GetType(PrintDocument).GetMethod("OnBeginPrint", Member).Invoke(document, {New PrintEventArgs()})

            Dim controller = DirectCast(services.GetService(GetType(IViewController)), IViewController)
            Dim positions = {NewPosition("P1", 500, 900), NewPosition("P2", 400, 600)}
            ' page survives the loop so that the last page's HasMorePages can be stored. It stays
            ' Nothing only if no page is ever drawn.
            Dim page As PrintPageEventArgs = Nothing
            For Each position In positions
                ' The design code service is set to the position's code before the position
                ' becomes the model and is calculated.
                DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString(position.Common.DesignCode)
                controller.SetModel(position, True)
                controller.StartCalculation()
                ' HasNextPosition is True for P1 and False for P2, the last element of the array.
                runType.GetProperty("HasNextPosition", Member).SetValue(run, position IsNot positions.Last())
                runType.GetProperty("Position").SetValue(run, position)
                ' The position is marked as printing. The loop below calls the page handler until
                ' the printing object clears IsPrinting, so a handler that never clears it would
                ' hang this loop.
                runType.GetProperty("IsPrinting").SetValue(run, True)
                While CBool(runType.GetProperty("IsPrinting").GetValue(run))
                    ' Each page gets a fresh bitmap and Graphics, disposed after the handler
                    ' returns. The margin rectangle lies inside the page bounds.
                    Using image As New Bitmap(827, 1169), g = Graphics.FromImage(image)
                        page = New PrintPageEventArgs(g, New Rectangle(98, 39, 689, 1051), New Rectangle(0, 0, 827, 1169), New PageSettings())
                        GetType(PrintDocument).GetMethod("OnPrintPage", Member).Invoke(document, {page})
                    End Using
                End While
            Next
            ' The results go into this domain's data slots, where the test reads them after the
            ' run.
            AppDomain.CurrentDomain.SetData("pages", pages.Where(Function(info) info.StartsWith("Printing")).ToArray())
            AppDomain.CurrentDomain.SetData("more", page.HasMorePages)
        End Sub

        ''' <summary>
        ''' A printing object cancelled once is printed again, as from the preview: no run starts, so
        ''' the page handler must not wait for a position.
        ''' </summary>
        Public Shared Sub PrintAfterCancel()
            Const Member = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
            Dim run = Activator.CreateInstance(Type.GetType("SOLRITO.MergedPrinting.Services.MergedPrintingService+PrintingObject, SOLRITOMergedPrintingServices"))
            ' Cancel is called before any BeginPrint or position, matching a printing object
            ' printed again from the preview.
            run.GetType().GetMethod("Cancel").Invoke(run, Nothing)
            Dim document = DirectCast(run.GetType().GetProperty("PrintDocument").GetValue(run), PrintDocument)
            Using image As New Bitmap(827, 1169), g = Graphics.FromImage(image)
                Dim page As New PrintPageEventArgs(g, New Rectangle(98, 39, 689, 1051), New Rectangle(0, 0, 827, 1169), New PageSettings())
                ' One page with no position set; if the handler waited here, this call would block
                ' the test.
                GetType(PrintDocument).GetMethod("OnPrintPage", Member).Invoke(document, {page})
                AppDomain.CurrentDomain.SetData("more", page.HasMorePages)
            End Using
        End Sub

        ''' <summary>
        ''' Builds an ETA inner column (case 1) with square sides, h = 250 mm, d = 210 mm, C30/37,
        ''' rho = 1.0 % and the given VEd.
        ''' </summary>
        Private Shared Function NewPosition(name As String, column As Double, vEd As Double) As HDBPosition
            Dim result As New HDBPosition With {.Name = name}
            result.Common.DesignCode = "ETA"
            result.Common.UnitCase = 1
            result.Geometry.Column.a(Linear.mm) = column
            result.Geometry.Column.b(Linear.mm) = column
            result.Geometry.Slab.h(Linear.mm) = 250
            result.Geometry.Slab.dm(Linear.mm) = 210
            result.Geometry.Slab.Concrete = "C30/37"
            result.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(result.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            result.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            ' The load increase is preset to 10 % on each position before it is handed to the
            ' printing run.
            result.Loads.StaticLoad.LoadIncreasePercent = 10
            result.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            Return result
        End Function

    End Class

End Namespace
