Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationTests

    Public Class ETADSeismicTests

        <Fact>
        Public Sub Explore()
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            position.Loads.StaticLoad.LoadIncreasePercent = 5
            position.Loads.StaticLoad.IsLoadDin4149 = True
            position.Loads.StaticLoad.PunchingShearforceEarthquake(Pointload.kN) = 700
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = "ETAD"
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString("ETAD")
            Dim calculation = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
            AddHandler calculation.Requesting, Sub(s, e) Console.WriteLine("REQ " & e.Request.ToString() & " " & CType(e.Request, Object).GetType().Name)
            Dim vs = DirectCast(services.GetService(GetType(IValidationService)), IValidationService)
            Console.WriteLine("VAL " & (vs Is Nothing).ToString())
            If vs IsNot Nothing Then
            vs.refresh()
            Console.WriteLine("VAL " & vs.IsSuccess & vs.Enabled)
            End If
            Try
            calculation.Start() : calculation.CalculationStrategy.Start()
            Catch ex As Exception
            Console.WriteLine("EXC " & ex.ToString())
            End Try
            calculation.Start()
            Walk(DirectCast(calculation.CalculationStrategy, SOLRITO.Calculation.Kernel.ETA.ETADCalculation).BaseCalculation, "base", New HashSet(Of Object)(), 0)
            Dim st = calculation.CalculationStrategy
            Console.WriteLine("STRATEGY " & If(st Is Nothing, "null", st.GetType().FullName) & " OK=" & calculation.Status.OK)
            Console.WriteLine("RESULTS " & If(position.Results Is Nothing, "null", position.Results.GetType().FullName))
            Dim r = TryCast(position.Results, SOLRITO.Results.ETADCalculationResult)
            If r IsNot Nothing Then
                Dim sr = CType(r.StaticResults, SOLRITO.Results.ETACalculationResult)
                Dim er = CType(r.SeismicResults, SOLRITO.Results.ETACalculationResult)
                Console.WriteLine($"ERR {r.ErrorID} static {sr.ErrorID} {sr.VEd} {sr.VEdBetaFactor} req={sr.IsReinforcementRequired} {sr.TypeIn} {sr.DecisiveReinforcement}")
                If er IsNot Nothing Then Console.WriteLine($"seis {er.ErrorID} {er.VEd} {er.VEdBetaFactor} req={er.IsReinforcementRequired} {er.TypeIn} {er.DecisiveReinforcement}")
                Dim k = CType(st, SOLRITO.Calculation.Kernel.ETA.ETADCalculation)
                Dim b = CType(k.BaseCalculation, SOLRITO.Calculation.Kernel.ETACalculation)
                Console.WriteLine($"base AsC {b.AsC} ls {b.erf_ls_HDB} n {b.Elementanzahl} zcf {b.zcf} zdf {b.zdf} beta {b.BetaFak}")
                If k.SeismicCalculation IsNot Nothing Then
                    Dim c = CType(k.SeismicCalculation, SOLRITO.Calculation.Kernel.ETACalculation)
                    Console.WriteLine($"seis AsC {c.AsC} ls {c.erf_ls_HDB} n {c.Elementanzahl} zcf {c.zcf} zdf {c.zdf} din {c.DIN4149} {c.minRohDIN4149}")
                End If
            End If
        End Sub

        Private Shared Sub Walk(o As Object, path As String, seen As HashSet(Of Object), depth As Integer)
            If o Is Nothing OrElse depth > 40 Then Return
            Dim t = o.GetType()
            If t.IsPrimitive OrElse TypeOf o Is String OrElse t.IsEnum Then Return
            If seen.Contains(o) Then Return
            seen.Add(o)
            If Not t.IsSerializable AndAlso Not GetType([Delegate]).IsAssignableFrom(t) Then
                Console.WriteLine("NONSER " & path & " : " & t.FullName)
            End If
            If TypeOf o Is [Delegate] Then
                For Each d In DirectCast(o, [Delegate]).GetInvocationList()
                    Walk(d.Target, path & ".target(" & d.Method.Name & ")", seen, depth + 1)
                Next
                Return
            End If
            If TypeOf o Is Array Then
                Dim i = 0
                For Each x In DirectCast(o, Array)
                    Walk(x, path & "[" & i & "]", seen, depth + 1) : i += 1
                Next
                Return
            End If
            Dim tt = t
            While tt IsNot Nothing
                For Each f In tt.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                    If f.IsNotSerialized Then Continue For
                    Walk(f.GetValue(o), path & "." & f.Name, seen, depth + 1)
                Next
                tt = tt.BaseType
            End While
        End Sub

    End Class

End Namespace
