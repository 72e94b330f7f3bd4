Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports Xunit

Namespace SOLRITOResultsTests

    ''' <summary>
    ''' Kernel values (mm, mm², N, kN/m) turned into result objects and read back in the units of
    ''' the program's AppMeasureUnit (cm, cm², kN, kN/m unless changed).
    ''' </summary>
    Public Class ResultTests

        ''' <summary>
        ''' The arguments alternate name and value, e.g. Values("ErrorID", 3, "VEd", 850000.0) gives
        ''' two entries. An odd count throws IndexOutOfRangeException on pairs(i + 1), and a
        ''' repeated name throws ArgumentException from Add.
        ''' </summary>
        Private Shared Function Values(ParamArray pairs As Object()) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            For i As Integer = 0 To pairs.Length - 1 Step 2
                result.Add(CStr(pairs(i)), pairs(i + 1))
            Next
            Return result
        End Function

        ''' <summary>The program's services, with the load-increase service that the results ask for.</summary>
        Private Shared Function NewServices() As ApplicationServices
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            ' Only the assembly of ApplicationServices and the load-increase assembly are loaded,
            ' and these are all the result tests need.
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly})
            Return services
        End Function

        <Fact>
        Public Sub EC2ResultIsReadInDisplayUnits()
            ' This inner perimeter proxy is passed in as the InnerPerimeter value of the outer
            ' kernel, and it is read back through the result's own InnerPerimeter.
            Dim inner = KernelResult.Create(Of IInnerPerimeterResultEC2(Of PerimeterType))(Values("UCrit", 2500.0, "ACrit", 150000.0, "VEdM", 310.0, "PerimeterType", PerimeterType.Type_1))
            Dim kernel = KernelResult.Create(Of IEC2Result(Of PerimeterType))(Values(
                "ErrorID", 3, "InnerPerimeter", inner, "VEd", 850000.0, "VRdC11", 420000.0, "A0", 90000.0, "dui", 120.0,
                "ElementMarginInside", 50.0, "AnchorCount14", 16, "Rho", 0.011, "MinRhoMoments", 0.004, "TypeIn", "HDB 14"))

            Dim result As New EC2CalculationResult(NewServices(), kernel)

            Assert.Equal(3, result.ErrorID)
            ' Forces come in N and are read in kN: 850000 gives 850, and 420000 gives 420.
            Assert.Equal(850, result.VEd, 6)
            Assert.Equal(420, result.VRdC11, 6)
            ' Areas go from mm² to cm² (90000 gives 900), and lengths from mm to cm (120 gives 12,
            ' 50 gives 5).
            Assert.Equal(900, result.A0, 6)
            Assert.Equal(12, result.dui, 6)
            Assert.Equal(5, result.ElementMarginInside, 6)
            Assert.Equal(16, result.AnchorCount14)
            ' Ratios and counts pass through unchanged. Rho is given but not asserted.
            Assert.Equal(0.004, result.MinRhoMoments, 9)
            Assert.Equal("HDB 14", result.TypeIn)
            ' The inner perimeter converts too: 2500 mm gives 250 cm and 150000 mm² gives 1500
            ' cm². VEdM keeps its 310.
            Assert.Equal(250, result.InnerPerimeter.UCrit, 6)
            Assert.Equal(1500, result.InnerPerimeter.ACrit, 6)
            Assert.Equal(310, result.InnerPerimeter.VEdM, 6)
            Assert.Equal(PerimeterType.Type_1, result.InnerPerimeter.PerimeterType)
        End Sub

        <Fact>
        Public Sub SIA2622013FormulaIsFilledWithTheLengthInDisplayUnits()
            Dim kernel = KernelResult.Create(Of ISIA2622013Result(Of PerimeterType))(Values("l_bar_x", 1250.0, "l_bar_x_Formula", "{0} + 2 * l"))

            ' The {0} in the kernel's formula is filled with 1250 mm read as 125.0 cm in the "0.0"
            ' format, followed by the unit symbol. The expected text is built with the same
            ' ToString, so the test holds in any culture.
            Dim result As New SIA2622013CalculationResult(NewServices(), kernel)

            ' 1250 mm shown in cm with one decimal.
            Assert.Equal(125.0.ToString("0.0") & " cm + 2 * l", result.l_bar_x_Formula)
        End Sub

        <Fact>
        Public Sub ETADReportsTheStaticErrorBeforeTheSeismicOne()
            Dim seismic = KernelResult.Create(Of IETAResult(Of PerimeterType, QdynBasis))(Values("ErrorID", 7))
            Dim staticFailed = KernelResult.Create(Of IETAResult(Of PerimeterType, QdynBasis))(Values("ErrorID", 5, "VEd", 600000.0))
            Dim staticOk = KernelResult.Create(Of IETAResult(Of PerimeterType, QdynBasis))(Values("ErrorID", 0))

            ' A failed static part (5) is reported ahead of the seismic error (7).
            Dim both As New ETADCalculationResult(NewServices(), KernelResult.Create(Of IETADResult(Of PerimeterType, QdynBasis))(Values("StaticResults", staticFailed, "SeismicResults", seismic)))
            Dim seismicOnly As New ETADCalculationResult(NewServices(), KernelResult.Create(Of IETADResult(Of PerimeterType, QdynBasis))(Values("StaticResults", staticOk, "SeismicResults", seismic)))
            ' With SeismicResults stored as Nothing, the result keeps it as Nothing and reports
            ' only the static 0.
            Dim withoutSeismic As New ETADCalculationResult(NewServices(), KernelResult.Create(Of IETADResult(Of PerimeterType, QdynBasis))(Values("StaticResults", staticOk, "SeismicResults", Nothing)))

            Assert.Equal(5, both.ErrorID)
            ' The static part is wrapped as an ETACalculationResult with its own conversion:
            ' 600000 N gives 600 kN.
            Assert.Equal(600, DirectCast(both.StaticResults, ETACalculationResult).VEd, 6)
            Assert.Equal(7, seismicOnly.ErrorID)
            Assert.Equal(0, withoutSeismic.ErrorID)
            Assert.Null(withoutSeismic.SeismicResults)
        End Sub

        <Fact>
        Public Sub DIN10451PerimeterListStartsAtKernelItemOne()
            ' The kernel's items are keyed 1 and 2, so a request for item 0 would throw
            ' KeyNotFoundException. result(0) reads key 1 (U 3000), so result index i maps to
            ' kernel item i + 1.
            Dim perimeters As New Dictionary(Of Integer, IMultiPerimeterResultDIN10451) From {
                {1, KernelResult.Create(Of IMultiPerimeterResultDIN10451)(Values("U", 3000.0, "VEd", 240.0, "Asw", 1250.0, "IsMinAsw", True))},
                {2, KernelResult.Create(Of IMultiPerimeterResultDIN10451)(Values("U", 4200.0, "VEd", 170.0, "Asw", 800.0))}}
            Dim kernel = KernelResult.Create(Of IDIN10451Result(Of PerimeterType))(Values(
                "Count", 2, "Item", New Func(Of Integer, IMultiPerimeterResultDIN10451)(Function(i) perimeters(i)),
                "UCrit", 2800.0, "VRdCt", 510000.0, "VRdMax", 260.0))

            Dim result As New DIN10451CalculationResult(NewServices(), kernel)

            Assert.Equal(2, result.Count)
            ' 3000 mm gives 300 cm, and Asw 1250 mm² gives 12.5 cm². IsMinAsw is set only on the
            ' first item, so the second would read False.
            Assert.Equal(300, result(0).U, 6)
            Assert.Equal(12.5, result(0).Asw, 6)
            Assert.True(result(0).IsMinAsw)
            Assert.Equal(420, result(1).U, 6)
            ' The perimeter VEd keeps its value, 170, while U 4200 mm gives 420 cm.
            Assert.Equal(170, result(1).VEd, 6)
            ' UCrit 2800 mm gives 280 cm, and VRdCt 510000 N gives 510 kN; VRdMax passes through
            ' as 260.
            Assert.Equal(280, result.UCrit, 6)
            Assert.Equal(510, result.VRdCt, 6)
            Assert.Equal(260, result.VRdMax, 6)
        End Sub

        <Fact>
        Public Sub HDBSResultTakesTheLargerSideError()
            Dim left = KernelResult.Create(Of IEC2ResultHDBSValues)(Values("ErrorID", 0))
            Dim right = KernelResult.Create(Of IEC2ResultHDBSValues)(Values("ErrorID", 4))

            ' With side errors 0 and 4, the combined result reports 4, and each side keeps its own
            ' ErrorID.
            Dim result As New EC2CalculationResultHDBS(NewServices(), KernelResult.Create(Of IEC2ResultHDBS)(Values("Left", left, "Right", right)))

            Assert.Equal(4, result.ErrorID)
            Assert.Equal(0, result.Left.ErrorID)
            Assert.Equal(4, result.Right.ErrorID)
        End Sub

        <Fact>
        Public Sub SIA2622013VRdSyIsTakenInKilonewtonsAndFollowsAUnitChange()
            Dim services = NewServices()
            ' VRdSy and VEd are both given as 250, but VRdSy is taken as kN (read as 250) and VEd
            ' as N (read as 0.25 kN).
            Dim kernel = KernelResult.Create(Of ISIA2622013Result(Of PerimeterType))(Values("VRdSy", 250.0, "VEd", 250.0, "ErrorID", 2))

            Dim result As New SIA2622013CalculationResult(services, kernel)
            Assert.Equal(2, result.ErrorID)
            Assert.Equal(250, result.VRdSy, 6)
            Assert.Equal(0.25, result.VEd, 9)

            ' The unit is changed after the result was built, and later reads follow it: VRdSy
            ' becomes 250000 N and VEd 250 N. The result therefore converts on each read rather
            ' than when it is built.
            services.GetService(GetType(AppMeasureUnit)).PointloadUnit = Pointload.N
            Assert.Equal(250000, result.VRdSy, 6)
            Assert.Equal(250, result.VEd, 9)
        End Sub

    End Class

End Namespace
