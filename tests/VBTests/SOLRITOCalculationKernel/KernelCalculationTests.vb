Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' An inner square column 400 x 400 mm in a slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %,
    ''' load increase 5 %, driven as the calculation service drives the kernel: kernel services,
    ''' the design code's calculation, the input, Start.
    ''' </summary>
    Public Class KernelCalculationTests

        Private Shared Function Calculate(make As Func(Of ApplicationServices, CalculationKernelServices, DesignCodeMethodBase), vEd As Double, rho As Double, Optional art As EnumDictionary.eHDBArt = EnumDictionary.eHDBArt.HDB2er3er, Optional withRailLayouts As Boolean = False, Optional configure As Action(Of DesignCodeMethodBase) = Nothing) As DesignCodeMethodBase
            Dim app As New ApplicationServices(SOLRITO.Contracts.ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly})
            ' The program's stud rail layouts, which some kernels look up while choosing the rails.
            If withRailLayouts Then app.LoadServices({GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly})
            Dim kernel As New CalculationKernelServices(app)
            Dim calculation As DesignCodeMethodBase = make(app, kernel)

            Dim column = kernel.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall1" : column.d = 40 : column.b = 40
            Dim slab = kernel.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.d0 = 25 : slab.hm = 21 : slab.mue = rho : slab.beton = "C30/37"

            With calculation
                .Clear()
                .UnitCase = 1 : .h = 250 : .dm = 210 : .a = 400 : .b = 400
                .VEd = vEd : .beta = 5
                .RhoProvider = New rhoSimple()
                .roh = rho : .roh_crit = rho
                .Beton = "C30/37"
                .WithHDB = True
                .HDBArt = art
                .Set_select_ds(True, True, True, True, True, True, False, True)
                If configure IsNot Nothing Then configure(calculation)
                .Start()
            End With
            Return calculation
        End Function

        Private Shared ReadOnly Din As Func(Of ApplicationServices, CalculationKernelServices, DesignCodeMethodBase) = Function(a, k) New DIN1045_1Calculation(a, k)
        Private Shared ReadOnly Ec2 As Func(Of ApplicationServices, CalculationKernelServices, DesignCodeMethodBase) = Function(a, k) New Ec2FraCalculation(a, k)

        <Fact>
        Public Sub Din1045_1ResistanceWithoutShearReinforcement()
            Dim c = Calculate(Din, 400000, 1.0)

            ' kappa = 1 + sqrt(200/210); vRd,ct = 0.14 kappa (rho fck)^(1/3) d; ucrit = 4 a + 2 pi 1.5 d.
            Dim kappa = 1 + Math.Sqrt(200 / 210.0)
            Dim vRdct = 0.14 * kappa * (1.0 * 30) ^ (1 / 3) * 210
            Dim ucrit = 4 * 400 + 2 * Math.PI * 1.5 * 210
            Assert.True(c.IsOk)
            Assert.Equal(vRdct, c.vRd_ct_m_crit, 6)
            Assert.Equal(ucrit, c.ucrit, 6)
            Assert.Equal(vRdct * ucrit, c.VRd_ct, 3)
            ' 1.05 * 400 kN stays below VRd,ct = 646 kN: no reinforcement, no elements.
            Assert.False(c.Is_As_necessary)
            Assert.Equal(0, c.Elementanzahl)
        End Sub

        <Fact>
        Public Sub Din1045_1LargerLoadNeedsStudRails()
            Dim c = Calculate(Din, 900000, 1.0)

            Assert.True(c.IsOk)
            Assert.True(c.Is_As_necessary)
            ' AsC = VEd beta nue / fyd with nue = 1.4 - ...: more load, more stud steel than the smaller load.
            Assert.True(c.AsC > Calculate(Din, 800000, 1.0).AsC)
            Assert.True(c.AsC > 0)
        End Sub

        <Fact>
        Public Sub Ec2ResistanceWithoutShearReinforcement()
            Dim c = Calculate(Ec2, 400000, 1.0)

            ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d; VRd,max = 13.5 sqrt(d/u0) vRd,c u0, u0 = 4 a.
            Dim k = 1 + Math.Sqrt(200 / 210.0)
            Dim vRdc = 0.12 * k * (1.0 * 30) ^ (1 / 3) * 210
            Dim u1 = 4 * 400 + 2 * Math.PI * 2 * 210
            Assert.True(c.IsOk)
            Assert.Equal(vRdc, c.vRd_ct_m_crit, 6)
            Assert.Equal(u1, c.ucrit, 6)
            Assert.Equal(vRdc * u1, c.VRd_ct, 3)
            Assert.Equal(13.5 * Math.Sqrt(210 / 1600.0) * vRdc * 1600, c.VRd_max_HDB, 3)
            Assert.False(c.Is_As_necessary)
            Assert.Equal(0, c.Elementanzahl)
        End Sub

        <Fact>
        Public Sub Ec2LargerLoadNeedsStudRails()
            Dim smaller = Calculate(Ec2, 800000, 1.0)
            Dim larger = Calculate(Ec2, 900000, 1.0)

            Assert.True(larger.IsOk)
            Assert.True(larger.Is_As_necessary)
            Assert.True(larger.AsC > smaller.AsC)
        End Sub

        <Fact>
        Public Sub Din1045_1LanladexRailsWithoutAThirdStudGetTheirLength()
            ' 4 studs without the third-stud layout: ls = ((4 - 2) 0.75 + 1) d = 2.5 d = 525 mm, as for HDB-F.
            For Each art In {EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32}
                Dim c = Calculate(Din, 900000, 1.0, art)
                Assert.True(c.IsOk)
                Assert.Equal(525, c.lsExisting, 6)
            Next
        End Sub

        <Fact>
        Public Sub Hung2006LanladexRailsWithoutAThirdStudGetTheirLength()
            ' Two studs without the third-stud layout: ls = ((2 - 2) 0.75 + 1) d = d = 210 mm, as for HDB-F.
            For Each art In {EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32}
                Assert.Equal(210, Calculate(Function(a, k) New HUNG2006Calculation(a, k), 900000, 1.0, art, True).lsExisting, 6)
            Next
        End Sub

        <Fact>
        Public Sub PrecastSlabWithoutBondProofIsCalculated()
            ' A precast slab without stud rails that needs reinforcement (written back, so the
            ' shear reinforcement is taken without asking) and no bond proof object set: nothing
            ' is to be proved, so the bond proof is skipped and the design ends normally.
            Dim precast As Action(Of DesignCodeMethodBase) = Sub(k)
                                                                  k.SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab
                                                                  k.WithHDB = False
                                                                  k.IsDataWritingBack = True
                                                              End Sub
            Dim c = Calculate(Din, 900000, 1.0, configure:=precast)

            Assert.True(c.IsOk)
            Assert.True(c.Is_As_necessary)
        End Sub

        <Fact>
        Public Sub SweStudFactorZetaSIs1_5WhereTwiceRsEqualsC()
            Dim swe As Func(Of ApplicationServices, CalculationKernelServices, DesignCodeMethodBase) = Function(a, k) New SWECalculation(a, k)
            ' rho = 0.5 % (below the SWE maximum); rs does not depend on sigma0.
            Dim rs = DirectCast(Calculate(swe, 300000, 0.5), SWECalculation).rs
            ' sigma0 = VEd / (16 rs^2) puts the moment zero points c = sqrt(VEd / sigma0) / 2 = 2 rs apart.
            Dim c = DirectCast(Calculate(swe, 300000, 0.5, configure:=Sub(k) k.SIGMA_0 = 300000 / (16 * rs ^ 2)), SWECalculation)

            ' At 2 rs / c = 1: alfa = 1, max beta = 1, zeta = 1.6 - d/1000 + 0.15 = 1.54 and
            ' zetaS = 1.5, so VRd,max / VRd = zetaS ucrit / (zeta u1).
            Assert.Equal(1.5, c.VRd_max_HDB / c.VRd_BHB * 1.54 * c.U1 / c.ucrit, 6)
        End Sub

        <Fact>
        Public Sub SweUnlistedGradeKeepsTheDesignStrengthWhenTheSafetyClassIsSetAgain()
            Dim swe As Func(Of ApplicationServices, CalculationKernelServices, DesignCodeMethodBase) = Function(a, k) New SWECalculation(a, k)
            ' C55/67 is not in the table, so fcc (and with it k, z and fv1,id) stays as it was.
            Dim once = DirectCast(Calculate(swe, 300000, 0.5, configure:=Sub(k) k.Beton = "C55/67"), SWECalculation)
            Dim again = DirectCast(Calculate(swe, 300000, 0.5, configure:=Sub(k)
                                                                               k.Beton = "C55/67"
                                                                               DirectCast(k, SWECalculation).SafetyClass = 3
                                                                               DirectCast(k, SWECalculation).SafetyClass = 3
                                                                           End Sub), SWECalculation)

            Assert.Equal(once.fv1_id, again.fv1_id, 9)
        End Sub

        <Fact>
        Public Sub ReinforcementRatioAboveTheLimitEndsInTheErrorResult()
            ' A load far beyond VRd,max asks for a ratio above max rho: error 100, no exception.
            Dim c = Calculate(Din, 3000000, 1.0)

            Assert.False(c.IsOk)
            Assert.Equal(100, c.ErrNr)
            Assert.False(c.Status.OK)
        End Sub

    End Class

End Namespace
