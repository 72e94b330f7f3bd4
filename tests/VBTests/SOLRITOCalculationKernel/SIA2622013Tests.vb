Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' SIA 262:2013 on the inner square column of the SIA 262 tests (400 x 400 mm, d = 210 mm,
    ''' C30/37, rho = 1.0 %), approximation level 1 unless a test asks for 2, driven through its
    ''' variants calculation.
    ''' </summary>
    Public Class SIA2622013Tests

        Private Shared Function Calculate(vEd As Double, rho As Double, Optional level As Integer = 1) As SIA2622013Calculation
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly})
            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er
            position.Common.UnitCase = 1
            position.Geometry.Column.a(SellaVia.Measurement.Linear.mm) = 400
            position.Geometry.Column.b(SellaVia.Measurement.Linear.mm) = 400
            Dim kernelServices As New CalculationKernelServices(app)
            Dim variants As New SIA2622013VariantsCalculation(app, kernelServices)

            Dim column = kernelServices.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall1" : column.d = 40 : column.b = 40
            Dim slab = kernelServices.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.d0 = 25 : slab.hm = 21 : slab.mue = rho : slab.beton = "C30/37"

            With DirectCast(variants.SelectedVariant, SIA2622013Calculation)
                .Clear()
                .UnitCase = 1 : .h = 250 : .dm = 210 : .a = 400 : .b = 400
                .VEd = vEd : .beta = 0
                .RhoProvider = New rhoSimple()
                .roh = rho : .roh_crit = rho
                .Beton = "C30/37"
                .WithHDB = True
                .HDBArt = SOLRITO.Calculation.Kernel.EnumDictionary.eHDBArt.HDB2er3er
                .Set_select_ds(True, True, True, True, True, True, False, True)
                .hA_PenetrationDepth = 0
                .dm_x = 210 : .dm_y = 210
                .lx = 6000 : .ly = 6000
                .ke = 1
                .roh_x = rho : .roh_y = rho
                .fsd = 434.7826086956522
                .MostGrainSize = 32
                .ApproximationLevel = level
            End With
            variants.Start()
            Return DirectCast(variants.SelectedVariant, SIA2622013Calculation)
        End Function

        Private Shared Function Result(c As SIA2622013Calculation) As SOLRITO.Contracts.Calculation.ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
            Return c
        End Function

        <Fact>
        Public Sub ResistanceWithoutShearReinforcementLevel1()
            Dim c = Calculate(300000, 1.0)

            ' u = 4 a + pi dv; tau_cd = 0.3 sqrt(fck) / 1.5; rs = 0.22 l; psi = 1.5 rs / d fsd / Es;
            ' kr = 1 / (0.45 + 0.18 psi d kg) with kg = 1 for 32 mm grain; VRd,c = kr tau_cd dv u ke.
            Dim u = 4 * 400 + Math.PI * 210
            Dim tauCd = 0.6 / 3 * Math.Sqrt(30)
            Dim psi = 1.5 * (0.22 * 6000) / 210 * 434.7826086956522 / 205000
            Dim kr = 1 / (0.45 + 0.18 * psi * 210)
            Assert.Equal(u, c.UCrit, 6)
            Assert.Equal(tauCd, Result(c).TauCd, 9)
            Assert.Equal(0.22 * 6000, Result(c).RsX, 9)
            Assert.Equal(kr, Result(c).kr_VRdc, 9)
            Assert.Equal(kr * tauCd * 210 * u, Result(c).VRdc(0), 3)
        End Sub

        <Fact>
        Public Sub LoadAboveVRdmaxEndsInTheErrorResult()
            ' 900 kN exceeds VRd,max (the index-1 resistance): error 10 ends the run, no exception.
            Dim c = Calculate(900000, 1.0)

            Assert.False(c.IsOk)
            Assert.Equal(10, c.ErrNr)
            Assert.False(c.Status.OK)
        End Sub

        <Fact>
        Public Sub MinimumRatioAboveTheMaximumEndsInTheErrorResult()
            ' Level 2 checks the ratio for the minimum moments: 6 MN asks for 2.18 %, above the
            ' maximum ratio 0.425 fcd / fsd, so nothing is designed and error 100 is the result.
            Dim c = Calculate(6000000, 0.5, 2)
            Assert.True(c.min_roh_x > c.max_roh)
            Assert.False(c.IsOk)
            Assert.Equal(100, c.ErrNr)
        End Sub

    End Class

End Namespace
