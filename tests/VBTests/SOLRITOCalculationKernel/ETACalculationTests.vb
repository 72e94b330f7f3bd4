Imports SellaVia.Measurement
Imports SOLRITO.Arrangement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' ETA calculations on an inner square column 500 x 500 mm in a slab h = 250 mm, d = 210 mm,
    ''' C30/37, rho = 1.0 %, load increase 10 %, as the program calculates them: the position of the
    ''' view controller, calculated by the program's calculation service, which hands its input to
    ''' the design code's kernel calculation with the program's perimeter and stud rail position
    ''' services. VEd in kN.
    ''' </summary>
    Public Class ETACalculationTests

        ''' <summary>The position calculated; the calculation strategy of the service (seismic: under DIN 4149, VEd also the earthquake force).</summary>
        Friend Shared Function Strategy(designCode As String, vEd As Double, rho As Double, seismic As Boolean, Optional configure As Action(Of HDBPosition) = Nothing) As ICalculationStrategy
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                              GetType(PerimeterService).Assembly, GetType(StudrailPositionService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
            ' The program's start refreshes its first position, which carries the code chosen (ETAD).
            DirectCast(app.GetService(GetType(IViewController)), SellaVia.Common.IController).Refresh()
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 500 : position.Geometry.Column.b(Linear.mm) = 500
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 210 : position.Geometry.Slab.DmY(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = rho
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            position.Loads.StaticLoad.IsLoadDin4149 = seismic
            position.Loads.StaticLoad.PunchingShearforceEarthquake(Pointload.kN) = vEd
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = designCode
            configure?.Invoke(position)
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)
            calculation.Start()
            Return calculation.CalculationStrategy
        End Function

        Private Shared Function Calculate(designCode As String, vEd As Double, Optional rho As Double = 1.0, Optional configure As Action(Of HDBPosition) = Nothing) As ETACalculation
            Return DirectCast(Strategy(designCode, vEd, rho, False, configure), ETACalculation)
        End Function

        <Fact>
        Public Sub EtaResistanceWithoutShearReinforcement()
            Dim c = Calculate("ETA", 400)

            ' kappa = 1 + sqrt(200/d); CRd,c = 0.18/1.5 (u0 = 4 a = 2000 lies between 4 d and 12 d);
            ' vRd,c = CRd,c kappa (rho fck)^(1/3) d; u1 at 2 d: 4 a + 2 pi 2 d.
            Dim kappa = 1 + Math.Sqrt(200 / 210.0)
            Dim vRdc = 0.12 * kappa * (1.0 * 30) ^ (1 / 3) * 210
            Dim u1 = 4 * 500 + 2 * Math.PI * 2 * 210
            Assert.True(c.IsOk)
            Assert.Equal(2000, c.u0, 6)
            Assert.Equal(vRdc, c.vRd_ct_m_crit, 6)
            Assert.Equal(u1, c.ucrit, 6)
            Assert.Equal(vRdc * u1, c.VRd_ct, 3)
            ' 1.1 * 400 kN stays below VRd,c = 718 kN: no reinforcement, no elements.
            Assert.False(c.Is_As_necessary)
            Assert.Equal(0, c.Elementanzahl)
        End Sub

        <Fact>
        Public Sub EtaLargerLoadNeedsTwelveStudRails()
            Dim c = Calculate("ETA", 900)

            ' As = 1.1 VEd nue / fyd with nue = 1 + 0.6 (d - 200) / 600 and fyd = 500 / 1.15.
            Assert.True(c.IsOk)
            Assert.Equal(1.1 * 900000 * 1.01 / (500 / 1.15), c.AsC, 6)
            ' A8 leaves 403 mm between its rails at d from the column, more than 1.7 d = 357 mm; A12
            ' passes, and 2299.8 mm2 / 12 = 191.6 mm2 fits two studs of 12 mm (226.2 mm2).
            Assert.Equal(12, c.Elementanzahl)
            Assert.Equal("A12", c.StudrailPositions.Name)
            Assert.StartsWith("SOLRITO-12/", c.StudrailTypeInside)
        End Sub

        <Fact>
        Public Sub EtaSpainRaisesTheLowerBoundOfBetaRed()
            ' beta_red = max(beta / (1.2 + beta ls / (40 d)), lower bound): below 1 here, so the bound
            ' decides, 1.1 in the ETA and 1.15 in its Spanish annex.
            Dim europe = Calculate("ETA", 900)
            Dim spain = Calculate("ETAES", 900)

            Assert.True(europe.IsOk And spain.IsOk)
            Assert.Equal(1.1, europe.BetaRed, 9)
            Assert.Equal(1.15, spain.BetaRed, 9)
        End Sub

        <Fact>
        Public Sub EtaAustriaRefusesARatioAboveItsMaximum()
            ' ETAA limits rho to 0.4 fcd / fyd = 0.4 * 20 / 434.8 = 1.84 %, the ETA to 2 %: 1.9 % ends in
            ' error 1100, not in an exception.
            Dim austria = Calculate("ETAA", 900, 1.9)
            Dim europe = Calculate("ETA", 900, 1.9)

            Assert.Equal(1.84, austria.max_roh, 9)
            Assert.False(austria.IsOk)
            Assert.Equal(1100, austria.ErrNr)
            Assert.True(europe.IsOk)
        End Sub

        <Fact>
        Public Sub EtaMinimumResistanceOfTheOuterZoneInterpolatesOnD()
            ' Outside the studs vRd,c,min = f / gammaC kappa^1.5 sqrt(fck) with f = 0.0525 up to d = 600 and
            ' 0.0375 from d = 800, linear in d between: d = 700 gives 0.045, whatever the column's
            ' penetration depth takes off dm,crit (here 550 mm, which would give 0.05625).
            Dim c = Calculate("ETA", 900, configure:=Sub(p)
                                                          p.Geometry.Slab.h(Linear.mm) = 800 : p.Geometry.Slab.dm(Linear.mm) = 700 : p.Geometry.Slab.DmY(Linear.mm) = 700
                                                          p.Geometry.Column.PenetrationDepth(Linear.mm) = 150
                                                      End Sub)

            Dim kappa = 1 + Math.Sqrt(200 / 700.0)
            Assert.Equal(0.045 / 1.5 * kappa ^ 1.5 * Math.Sqrt(30), c.vmin_a_m2, 9)
        End Sub

    End Class

End Namespace
