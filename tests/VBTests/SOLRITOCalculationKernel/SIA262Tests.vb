Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' SIA 262 (HDB974 calculation) on an inner square column 400 x 400 mm, slab h = 250 mm,
    ''' d = 210 mm, C30/37, rho = 1.0 %, driven as the calculation service drives it: kernel services,
    ''' the variants calculation of the design code, the input of its selected variant, Start.
    ''' </summary>
    Public Class SIA262Tests

        Private Shared Function Calculate(vEd As Double, rho As Double, writingBack As Boolean) As HDB974.SIA262Calculation
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly})
            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDBcomplete
            position.Common.UnitCase = 1
            position.Geometry.Column.a(SellaVia.Measurement.Linear.mm) = 400
            position.Geometry.Column.b(SellaVia.Measurement.Linear.mm) = 400
            Dim kernelServices As New CalculationKernelServices(app)
            Dim variants As New HDB974.SIA262VariantsCalculation(app, kernelServices)

            Dim column = kernelServices.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall1" : column.d = 40 : column.b = 40
            Dim slab = kernelServices.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.d0 = 25 : slab.hm = 21 : slab.mue = rho : slab.beton = "C30/37"

            Dim sia = DirectCast(variants.SelectedVariant, HDB974.SIA262Calculation)
            With sia
                .Clear()
                .UnitCase = 1 : .h = 250 : .dm = 210 : .a = 400 : .b = 400
                .VEd = vEd : .beta = 0
                .RhoProvider = New rhoSimple()
                .roh = rho : .roh_crit = rho
                .Beton = "C30/37"
                .WithHDB = True
                .HDBArt = SOLRITO.Calculation.Kernel.EnumDictionary.eHDBArt.HDBcomplete
                .Set_select_ds(True, True, True, True, True, True, False, True)
                .hA_PenetrationDepth = 0
                .dm_x = 210 : .dm_y = 210
                .lx = 6000 : .ly = 6000
                .ke = 1 : .ke_From = SOLRITO.Calculation.Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Input
                .roh_x = rho : .roh_y = rho
                .MostGrainSize = 32
                .IsDataWritingBack = writingBack
            End With
            variants.Start()
            Return DirectCast(variants.SelectedVariant, HDB974.SIA262Calculation)
        End Function

        <Fact>
        Public Sub ResistanceWithoutShearReinforcement()
            Dim c = Calculate(300000, 1.0, False)

            ' Fall 1: u = 4 a + pi d; C30/37 gives fcd 20 and tau_cd 1.1; fsd 435;
            ' mRd = d^2 fcd w (1 - w/2) with w = rho fsd / fcd; VRd = kr tau_cd d u.
            Dim u = 4 * 400 + Math.PI * 210
            Dim w = 0.01 * 435 / 20
            Assert.True(c.IsOk)
            Assert.Equal(u, c.UCrit, 6)
            Assert.Equal(210 ^ 2 * 20 * w * (1 - w / 2), c.MRd_x(0), 6)
            Assert.Equal(c.Kr(0) * 1.1 * 210 * u, c.VRdeff, 0)
            ' 300 kN stays below VRd = 700 kN: no reinforcement, no elements.
            Assert.False(c.AsNecessary)
            Assert.Equal(0, c.Elementanzahl)
        End Sub

        <Fact>
        Public Sub LargerLoadNeedsMoreStudSteel()
            Dim smaller = Calculate(800000, 1.0, False)
            Dim larger = Calculate(900000, 1.0, False)

            Assert.True(larger.AsNecessary)
            Assert.True(larger.AsC > smaller.AsC)
        End Sub

        <Fact>
        Public Sub RatioBelowTheMinimumEndsInTheErrorResult()
            ' While writing back no question is asked: too little flexural reinforcement is error 100.
            Dim c = Calculate(600000, 0.15, True)
            Assert.False(c.IsOk)
            Assert.Equal(100, c.ErrNr)
            Assert.Equal(100, DirectCast(c, ICalculationErrorResult).ErrorID)
        End Sub

        <Fact>
        Public Sub MinimumRatioAboveTheMaximumEndsInTheErrorResult()
            ' 6 MN asks for a minimum ratio above the maximum 0.425 fcd / fsd. Nobody answers, so the
            ' question keeps its Yes: still error 100, and the run is not repeated.
            Dim c = Calculate(6000000, 0.5, False)
            Assert.False(c.IsRepeated)
            Assert.False(c.IsOk)
            Assert.Equal(100, c.ErrNr)
        End Sub

    End Class

End Namespace
