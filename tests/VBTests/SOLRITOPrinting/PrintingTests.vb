Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports SellaVia
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Printing
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOPrintingTests

    ''' <summary>
    ''' A page frame that keeps every text the report writes, besides drawing it.
    ''' </summary>
    Public Class RecordingFrame
        Inherits PageFrame

        ''' <summary>
        ''' Every overload below appends the text before handing it to the base frame, so this list
        ''' holds each row in the order the report writes it.
        ''' </summary>
        Public ReadOnly Property Texts As New List(Of String)

        Public Overrides Sub OutTextRow(g As Graphics, text As String)
            Texts.Add(text)
            MyBase.OutTextRow(g, text)
        End Sub

        Public Overrides Sub OutTextRow(g As Graphics, text As String, crlf As Boolean)
            Texts.Add(text)
            MyBase.OutTextRow(g, text, crlf)
        End Sub

        Public Overrides Sub OutTextRowf(g As Graphics, text As String, Optional crlf As Boolean = True)
            Texts.Add(text)
            MyBase.OutTextRowf(g, text, crlf)
        End Sub

        Public Overrides Sub OutTextRowf(g As Graphics, x As Single, row As Single, text As String)
            Texts.Add(text)
            MyBase.OutTextRowf(g, x, row, text)
        End Sub
    End Class

    ''' <summary>
    ''' The report headers print the program's version, the description of the entry assembly. The
    ''' printing runs in an application domain entered through an exe that carries one, as the
    ''' program's exe does; the domain hands back what it stores with SetData.
    ''' </summary>
    Friend Module ProgramDomain

        ''' <summary>
        ''' The path of the host exe, built on the first Run and reused by every later domain in the
        ''' same test process.
        ''' </summary>
        Private s_host As String

        ''' <summary>
        ''' The data arguments must come in key/value pairs, because the loop reads data(i) as the
        ''' key and data(i + 1) as its value. The caller must unload the returned domain after it
        ''' has read the results.
        ''' </summary>
        Public Function Run(callback As CrossAppDomainDelegate, ParamArray data() As Object) As AppDomain
            If s_host Is Nothing Then s_host = CreateHost()
            Dim domain = AppDomain.CreateDomain("HDB", Nothing, AppDomain.CurrentDomain.SetupInformation)
            ' Running the host's empty Main makes the host exe the domain's entry assembly. The
            ' printing then reads its description attribute as the program version.
            domain.ExecuteAssembly(s_host)
            ' The keys and values are stored before DoCallBack, so the callback can read them at
            ' once with GetData.
            For i As Integer = 0 To data.Length - 1 Step 2
                domain.SetData(CStr(data(i)), data(i + 1))
            Next
            domain.DoCallBack(callback)
            Return domain
        End Function

        Private Function CreateHost() As String
            ' A fresh GUID folder keeps this host from clashing with a host saved by another run.
            Dim folder = Path.Combine(Path.GetTempPath(), "HDB.Host." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            ' Save access writes the assembly to disk only. ExecuteAssembly then loads it from
            ' that file.
            Dim host = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("HDB.Host"), AssemblyBuilderAccess.Save, folder)
            host.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyDescriptionAttribute).GetConstructor({GetType(String)}), {"11.41"}))
            Dim program = host.DefineDynamicModule("HDB.Host", "HDB.Host.exe").DefineType("Program", TypeAttributes.Public)
            Dim main = program.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, GetType(Void), {GetType(String())})
            ' Main only returns. The exe exists for its entry point and its description, not for
            ' any work of its own.
            main.GetILGenerator().Emit(OpCodes.Ret)
            ' The type must be completed before the assembly can be saved.
            program.CreateType()
            host.SetEntryPoint(main)
            host.Save("HDB.Host.exe")
            Return Path.Combine(folder, "HDB.Host.exe")
        End Function

    End Module

    ''' <summary>
    ''' An inner square column 500 x 500 mm in a slab h = 250 mm, d = 210 mm, C30/37, load increase
    ''' 10 %, calculated to the ETA by the program's calculation service and printed by its printing
    ''' service page by page into A4 images, as merged printing hands its pages to it (a print
    ''' document needs an installed printer, which Mono here lacks). Mono's libgdiplus places text
    ''' in pixels whatever the page unit, so the images are not checked: the tests check the page
    ''' count and the texts the report writes.
    ''' </summary>
    Public Class PrintingTests

        ''' <summary>
        ''' The optional flags select the scenarios PrintInDomain builds: a different rho, an HDBZ
        ''' ground slab, a plain ground slab, or the HDB-S case over an intermediate support.
        ''' </summary>
        Private Shared Function Print(longPrinting As Boolean, vEd As Double, Optional rho As Double = 1.0, Optional groundSlabHdbZ As Boolean = False, Optional groundSlab As Boolean = False, Optional hdbsBothSides As Boolean = False) As (Pages As Integer, Text As String, WaterMark As Boolean)
            ' The key names here must match the keys PrintInDomain reads with GetData.
            Dim domain = ProgramDomain.Run(AddressOf PrintInDomain, "long", longPrinting, "vEd", vEd, "rho", rho, "hdbz", groundSlabHdbZ, "ground", groundSlab, "hdbs", hdbsBothSides)
            Try
                ' The results cross back as an Integer, a String and a Boolean that PrintInDomain
                ' stored with SetData.
                Return (CInt(domain.GetData("pages")), CStr(domain.GetData("text")), CBool(domain.GetData("watermark")))
            Finally
                ' The domain is unloaded only after its data has been read, so each call starts
                ' with fresh services and a fresh position.
                AppDomain.Unload(domain)
            End Try
        End Function

        ''' <summary>
        ''' This method is Shared so it can run as a CrossAppDomainDelegate inside the new domain.
        ''' It reads its inputs from the domain with GetData, calculates, prints every page, and
        ''' leaves the page count, the joined texts and the watermark flag in the domain for Print
        ''' to read.
        ''' </summary>
        Public Shared Sub PrintInDomain()
            Dim data = AppDomain.CurrentDomain
            ' The en-GB culture formats decimals with a point, which the asserted texts such as
            ' "990.0 kN" depend on.
            Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo("en-GB")

            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Extended.VarNameService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, GetType(SOLRITO.Graphic2D.GeoPlan).Assembly, Assembly.Load("SOLRITOValidation"), GetType(PrintingFactory).Assembly})
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Name = "P1"
            position.Common.DesignCode = "ETA"
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 500
            position.Geometry.Column.b(Linear.mm) = 500
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            ' Rho is given in percent: 2.5 prints as "2.50 %".
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = CDbl(data.GetData("rho"))
            position.Loads.StaticLoad.VEd(Pointload.kN) = CDbl(data.GetData("vEd"))
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            If CBool(data.GetData("ground")) Then
                position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
                position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 150
            End If
            ' HDBZ also makes the slab a bottom plate, whether or not the ground flag is set.
            If CBool(data.GetData("hdbz")) Then
                position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
                position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            End If
            If CBool(data.GetData("hdbs")) Then
                ' HDB-S over an intermediate support: a slab d = 200 mm over a 300 mm wall, 150 kN/m
                ' (left) and 200 kN/m (right), as the HDB-S calculation test enters it.
                position.Common.UnitCase = EUnitCase.VectorBased
                position.Common.SupportType = SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports
                Dim hdbs As SOLRITO.Contracts.HDBS.IPositionHDBS = position
                hdbs.Geometry.Slab.H(Linear.mm) = 250
                hdbs.Geometry.Slab.D(Linear.mm) = 200
                hdbs.Geometry.Support.T(Linear.mm) = 300
                hdbs.Material.Concrete = "C30/37"
                hdbs.Material.RhoL = 1.0
                hdbs.Material.GrainSize(Linear.mm) = 32
                hdbs.Loads.Left.VEd(Lineload.kN_m) = 150
                hdbs.Loads.Right.VEd(Lineload.kN_m) = 200
            End If
            ' The design code is set on the service as well as on the position, and this is done
            ' before the calculation starts.
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString("ETA")
            ' The calculation must run before printing.Init, so that the report has results to
            ' print.
            DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService).Start()

            Dim printing = DirectCast(services.GetService(GetType(IPrintingService)), IPrintingService)
            printing.Options.LongPrinting = CBool(data.GetData("long"))
            Dim frame As New RecordingFrame
            ' The frame must be initialised before it is handed to the printing service.
            frame.Init(New Print_PHYSICAL, New Font("Arial", 9))
            printing.Init(position, EPrintSubject.Results, printing.Options, frame)

            Dim pages = 0
            Dim more As Boolean
            Do
                ' A4 is 8.27 x 11.69 inches, so 827 x 1169 pixels is A4 in hundredths of an inch.
                ' Each page gets a new bitmap, which is disposed at the end of the iteration.
                Using page As New Bitmap(827, 1169), g = Graphics.FromImage(page)
                    ' The margin bounds sit inside the page bounds, and the report lays its rows
                    ' out within them.
                    Dim e As New PrintPageEventArgs(g, New Rectangle(98, 39, 689, 1051), New Rectangle(0, 0, 827, 1169), New System.Drawing.Printing.PageSettings())
                    ' The frame is drawn first on every page, then the report content is drawn
                    ' over it.
                    frame.Draw(g, String.Empty, position.Name)
                    printing.Print(Nothing, e)
                    more = e.HasMorePages
                End Using
                ' The count rises after each page is printed, so a report that ends on its first
                ' call counts as 1 page.
                pages += 1
            Loop While more
            data.SetData("pages", pages)
            ' The rows are joined with line feeds, so a test can look for any row, or any part of
            ' a row, with Contains.
            data.SetData("text", String.Join(vbLf, frame.Texts))
            data.SetData("watermark", frame.WaterMarkVisible)
        End Sub

        ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d (mm).
        Private Shared ReadOnly U1 As Double = 4 * 500 + 2 * System.Math.PI * 2 * 210
        ''' <summary>
        ''' Worked example: u1 = 2000 + 2π·420 = 4638.9 mm, k = 1 + sqrt(200/210) = 1.976, and
        ''' (1.0·30)^(1/3) = 3.107. That gives VRd,c = 0.12·1.976·3.107·210·4638.9/1000 ≈ 717.7 kN.
        ''' This value holds only for the default rho of 1.0.
        ''' </summary>
        Private Shared ReadOnly VRdc As Double = 0.12 * (1 + System.Math.Sqrt(200 / 210.0)) * 30 ^ (1 / 3) * 210 * U1 / 1000

        <Fact>
        Public Sub LongReportPrintsTheChecksOnOnePageAndTheDrawingOnTheNext()
            Dim report = Print(True, 900)

            Assert.Equal(2, report.Pages)
            ' The perimeter 4638.9 mm is printed in centimetres, as 463.9 cm.
            Assert.Contains($"{U1 / 10:0.0} cm", report.Text)
            ' VRd,c below VEd beta = 900 kN * 1.1: reinforcement, whose outer perimeter follows.
            Assert.Contains($"d = {VRdc:0.0} kN < 990.0 kN = V</BOT/Ed/>", report.Text)
            Assert.Contains("</UNL/At the outer perimeter/>", report.Text)
            Assert.Contains("</UNL/Laying drawing/>", report.Text)
            Assert.False(report.WaterMark)
        End Sub

        <Fact>
        Public Sub ShortReportFitsOnOnePage()
            Dim report = Print(False, 900)

            Assert.Equal(1, report.Pages)
            ' The short report aligns each value with tab stops at 105 and 110.
            Assert.Contains($"V</BOT/Rd,c/></TAB/105/>=</TAB/110/>{VRdc:0.0} kN", report.Text)
            Assert.Contains("</TAB/110/>990.0 kN", report.Text)
        End Sub

        <Fact>
        Public Sub LoadBelowTheResistanceEndsWithNoReinforcement()
            Dim report = Print(True, 400)

            ' Here 400 kN · 1.1 = 440 kN lies below 717.7 kN, so no reinforcement is needed and no
            ' outer perimeter is printed.
            Assert.Contains($"d = {VRdc:0.0} kN > 440.0 kN = V</BOT/Ed/>", report.Text)
            Assert.Contains("No shear reinforcement required", report.Text)
            Assert.DoesNotContain("At the outer perimeter", report.Text)
        End Sub

        <Fact>
        Public Sub RatioAboveTheMaximumIsNotRealisedAndWatermarked()
            ' The ETA allows rho up to 2 %.
            Dim report = Print(True, 900, 2.5)

            Assert.Contains("The existing reinforcement ratio 2.50 % is larger than the maximum permitted 2.00 %", report.Text)
            Assert.Contains("Proof of punching shear resistance not realised", report.Text)
            ' Once the ratio check fails, the control perimeter check is not printed, and the
            ' frame shows the watermark.
            Assert.DoesNotContain("At the control perimeter", report.Text)
            Assert.True(report.WaterMark)
        End Sub

        <Fact>
        Public Sub HdbZGroundSlabPrintsItsPerimeterAtACritWithoutIndexAndTheSoilPressureTerm()
            ' 1500 kN * 1.1 lies above 1.5 VRd,c, below which HDB elements are offered instead. The ground slab's
            ' control perimeter lies at a_crit = 1.0 d: u = 4 a + 2 pi d.
            Dim uCrit = (4 * 500 + 2 * System.Math.PI * 210) / 10
            ' For the ground slab, u = 2000 + 2π·210 = 3319.5 mm, which prints as 331.9 cm. 1650
            ' kN also exceeds 1.5 · 717.7 = 1076.6 kN.
            Dim shortReport = Print(False, 1500, groundSlabHdbZ:=True)
            Dim longReport = Print(True, 1500, groundSlabHdbZ:=True)

            Assert.Contains($"Length of perimeter</TAB/80/>u</BOT//></TAB/105/>=</TAB/110/>{uCrit:0.0} cm", shortReport.Text)
            ' The value 21.0 cm is a_crit = 1.0 d = 210 mm.
            Assert.Contains($"u (21.0 cm) </TAB/105/>=</TAB/110/>{uCrit:0.0} cm", longReport.Text)
            Assert.Contains("· u · d + </SYM/b/> · 0.5 · A</BOT/crit/> · σ</BOT/0/> = ", longReport.Text)
        End Sub

        <Fact>
        Public Sub GroundSlabReportsNameTheSlabTypeAndPrintTheSoilPressure()
            Dim longReport = Print(True, 900, groundSlab:=True)
            Dim shortReport = Print(False, 900, groundSlab:=True)

            Assert.Contains("  (</BOLD/Floor slab/>)", longReport.Text)
            Assert.Contains("Soil pressure</TAB/80/></sym/s/></BOT/0/></TAB/105/>=</TAB/110/>150 kN/m²", longReport.Text)
            Assert.Contains("Soil pressure</TAB/80/>σ</BOT/0/></TAB/105/>=</TAB/110/>150 kN/m²", shortReport.Text)
        End Sub

        <Fact>
        Public Sub HdbsReportOverAnIntermediateSupportPrintsBothSides()
            ' VEd is 0 here because the HDB-S loads are entered per side in PrintInDomain.
            Dim report = Print(True, 0, hdbsBothSides:=True)

            ' The left side's values in the first column, the right side's in the second.
            Assert.Contains("</BOLD/Left side/></TAB/140/></BOLD/Right side/>", report.Text)
            Assert.Contains("=  150 kN/m</TAB/140/>200 kN/m", report.Text)
            Assert.Contains("Type chosen Left side: 3 x [", report.Text)
        End Sub

        <Theory>
        <InlineData("")>
        <InlineData("de")>
        Public Sub OptionsAreMadeUnderACultureWithoutRegion(culture As String)
            ' The thread's culture is shared with later tests, so it is restored in Finally even
            ' when the assert fails.
            Dim previous = Threading.Thread.CurrentThread.CurrentCulture
            Try
                ' The empty name gives the invariant culture, and "de" gives a neutral culture.
                ' Neither has a region, and the options must still be created.
                Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(culture)
                Assert.Equal(String.Empty, New PrintOptions().Address)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = previous
            End Try
        End Sub

        <Fact>
        Public Sub PrintingServiceIsFoundByTheProgram()
            ' The shared program container, not a test domain, must resolve the printing service.
            Assert.IsType(Of SOLRITO.Printing.Printing)(ApplicationServices.GetInstance().GetService(GetType(IPrintingService)))
        End Sub

        <Fact>
        Public Sub PrinterIsChosenByCodeCaseLengthAndProduct()
            Assert.IsType(Of SpecificPrintingETA)(SpecificPrintingFactory.GetSpecificPrintingObject("ETA", "1", True, EPrintingCategory.HDB))
            Assert.IsType(Of SpecificPrintingETAD)(SpecificPrintingFactory.GetSpecificPrintingObject("ETAD", "3", True, EPrintingCategory.HDB))
            Assert.IsType(Of SpecificPrintingETA_HDBZ)(SpecificPrintingFactory.GetSpecificPrintingObject("ETA", "1", True, EPrintingCategory.HDB_Z))
            Assert.IsType(Of SpecificShortPrintingSWE)(SpecificPrintingFactory.GetSpecificPrintingObject("SWE", "4", False, EPrintingCategory.HDB))
            ' The short ETA report covers unit cases 1 to 9 only; case 10 gets the default printer.
            Assert.Null(SpecificPrintingFactory.GetSpecificPrintingObject("ETA", "10", False, EPrintingCategory.HDB))
            ' With an empty design code, no specific printer is chosen.
            Assert.Null(SpecificPrintingFactory.GetSpecificPrintingObject(String.Empty, "1", True, EPrintingCategory.HDB))
        End Sub

    End Class

End Namespace
