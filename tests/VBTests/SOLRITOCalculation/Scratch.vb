Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit
Namespace SOLRITOCalculationTests
    Public Class ScratchTests
        <Fact>
        Public Sub Scratch()
            SellaVia.Log.Logger.LogFile = "/tmp/hdb005.log"
            IO.File.Delete("/tmp/hdb005.log")
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly, GetType(SOLRITO.Perimeter.PerimeterService).Assembly})
            Dim v = services.Services.OfType(Of IValidationService).FirstOrDefault()
            If v IsNot Nothing Then v.Enabled = False
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Geometry.Slab.Concrete = "C30/37"
            position.Common.Product = EProduct.HdbZ
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Common.DesignCode = "ETA"
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 300
            position.Geometry.Slab.dm(Linear.mm) = 250
            position.Geometry.Slab.Concrete = "C30/37"
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            Dim calc = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
            calc.Start()
            Dim msg = "validation " & (v IsNot Nothing).ToString() & "; strategy " & If(calc.CalculationStrategy Is Nothing, "none", calc.CalculationStrategy.GetType().FullName) & "; results " & If(position.Results Is Nothing, "none", position.Results.GetType().FullName) & "; OK " & calc.Status?.OK.ToString() & "; log " & If(IO.File.Exists("/tmp/hdb005.log"), IO.File.ReadAllText("/tmp/hdb005.log").Substring(0, 600), "")
            Throw New Exception(msg)
        End Sub
    End Class
End Namespace
