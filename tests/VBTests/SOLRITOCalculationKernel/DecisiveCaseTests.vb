Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' The case an ETA calculation reports as deciding: an inner column 500 x 500 mm in a slab
    ''' h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, load increase 10 %, as the program calculates
    ''' it to ETAD, which takes the seismic design (DIN 4149) into a second calculation loaded with
    ''' the earthquake force, here the same VEd (kN).
    ''' </summary>
    Public Class DecisiveCaseTests

        Private Shared Function Calculate(vEd As Double, seismic As Boolean) As ETA.ETADCalculation
            Return DirectCast(ETACalculationTests.Strategy("ETAD", vEd, 1.0, seismic), ETA.ETADCalculation)
        End Function

        <Fact>
        Public Sub SeismicSteelWhereNoCheckAsksForReinforcement()
            ' 1.1 * 400 kN stays below VRd,c: no check asks for steel, so the seismic minimum
            ' (2 anchors of 0.93 per mille over 3/4 d along u at 3.5 h) is the whole area.
            Dim c = DirectCast(Calculate(400, True).SeismicCalculation, ETACalculation)

            Dim u35h = 4 * 500 + 2 * Math.PI * 3.5 * 250
            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.AsC_for_Seismic_Design, c.DecisiveReinforcement)
            Assert.Equal(2 * 0.93 / 1000 * 0.75 * 210 * u35h, c.AsC, 6)
        End Sub

        <Fact>
        Public Sub SeismicSteelAboveTheAreaOfTheChecks()
            Dim c = DirectCast(Calculate(700, True).SeismicCalculation, ETACalculation)

            ' As = 1.1 VEd nue / fyd = 1.1 * 700 kN * 1.01 / (500 / 1.15) = 1788.8 mm2 lies below the
            ' seismic 2 * 0.93 / 1000 * 157.5 * u(3.5 h) = 2196.7 mm2, which raises it. Both cases need
            ' studs, so both are arranged with the larger area, the seismic case deciding.
            Dim u35h = 4 * 500 + 2 * Math.PI * 3.5 * 250
            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.Seismic, c.DecisiveReinforcement)
            Assert.Equal(2 * 0.93 / 1000 * 0.75 * 210 * u35h, c.AsC, 6)
        End Sub

        <Fact>
        Public Sub WithoutSeismicDesignNoCaseIsSet()
            Dim c = DirectCast(Calculate(700, False).BaseCalculation, ETACalculation)

            Assert.True(c.IsOk)
            Assert.Equal(EDecisiveCalculation.None, c.DecisiveReinforcement)
            Assert.Equal(1.1 * 700000 * 1.01 / (500 / 1.15), c.AsC, 6)
        End Sub

    End Class

End Namespace
