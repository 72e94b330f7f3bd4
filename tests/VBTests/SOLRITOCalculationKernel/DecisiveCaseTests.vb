Imports SellaVia.Measurement
Imports SOLRITO.Arrangement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' The case an ETA calculation reports as deciding: an inner column 500 x 500 mm in a slab
    ''' h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, load increase 10 %, with and without the seismic
    ''' design (DIN 4149), driven as the calculation service drives the kernel.
    ''' </summary>
    Public Class DecisiveCaseTests

        Private Shared Function Calculate(vEd As Double, seismic As Boolean) As ETACalculation
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(PerimeterService).Assembly, GetType(StudrailPositionService).Assembly})
            Dim kernel As New CalculationKernelServices(app)
            Dim calculation As New ETACalculation(app, kernel)
            app.AddService(SOLRITOResultsTests.KernelResult.Create(Of ICalculationService)(New Dictionary(Of String, Object) From {{"CalculationStrategy", calculation}}))

            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
            position.Common.DesignCode = "ETA"
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 500 : position.Geometry.Column.b(Linear.mm) = 500

            Dim column = kernel.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall1" : column.d = 50 : column.b = 50
            Dim slab = kernel.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.d0 = 25 : slab.hm = 21 : slab.mue = 1.0 : slab.beton = "C30/37"

            With calculation
                .Clear()
                .UnitCase = 1 : .h = 250 : .dm = 210 : .a = 500 : .b = 500
                .VEd = vEd : .beta = 10
                .RhoProvider = New rhoSimple()
                .roh = 1.0 : .roh_crit = 1.0
                .Beton = "C30/37"
                .DesignCode = "ETA"
                .hA_PenetrationDepth = 0
                .WithHDB = True
                .HDBArt = EnumDictionary.eHDBArt.HDB2er3er
                .DIN4149 = seismic
                .Set_select_ds(True, True, True, True, True, True, False, True)
                DirectCast(calculation, IRefresh).Refresh()
                .Start()
            End With
            Return calculation
        End Function

        <Fact>
        Public Sub SeismicSteelWhereNoCheckAsksForReinforcement()
            ' 1.1 * 400 kN stays below VRd,c: no check asks for steel, so the seismic minimum
            ' (2 anchors of 0.93 per mille over 3/4 d along u at 3.5 h) is the whole area.
            Dim c = Calculate(400000, True)

            Dim u35h = 4 * 500 + 2 * Math.PI * 3.5 * 250
            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.AsC_for_Seismic_Design, c.DecisiveReinforcement)
            Assert.Equal(2 * 0.93 / 1000 * 0.75 * 210 * u35h, c.AsC, 6)
        End Sub

        <Fact>
        Public Sub SeismicSteelAboveTheAreaOfTheChecks()
            Dim c = Calculate(700000, True)

            ' As = 1.1 VEd nue / fyd = 1.1 * 700 kN * 1.01 / (500 / 1.15) = 1788.8 mm2 lies below the
            ' seismic 2 * 0.93 / 1000 * 157.5 * u(3.5 h) = 2196.7 mm2, which raises it.
            Dim u35h = 4 * 500 + 2 * Math.PI * 3.5 * 250
            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.Original_Vrdct_not_relevant, c.DecisiveReinforcement)
            Assert.Equal(2 * 0.93 / 1000 * 0.75 * 210 * u35h, c.AsC, 6)
        End Sub

        <Fact>
        Public Sub WithoutSeismicDesignNoCaseIsSet()
            Dim c = Calculate(700000, False)

            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.None, c.DecisiveReinforcement)
            Assert.Equal(1.1 * 700000 * 1.01 / (500 / 1.15), c.AsC, 6)
        End Sub

    End Class

End Namespace
