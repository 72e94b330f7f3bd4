Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    Public Class ServiceTests

        <Fact>
        Public Sub FactoriesAndMarkedServicesAreFound()
            Dim services As New ApplicationServices(SOLRITO.Contracts.ApplicationRuntime.Production)
            ' Only the Project assembly is scanned, yet all three services are found in it.
            services.LoadServices({GetType(ApplicationServices).Assembly})

            Assert.IsType(Of ViewController)(services.GetService(GetType(SOLRITO.Contracts.IDataElementService)))
            Assert.IsType(Of HDBDesignCode)(services.GetService(GetType(SOLRITO.Contracts.IDesignCodeService)))
            Assert.IsType(Of MapService)(services.GetService(GetType(SOLRITO.Contracts.IMap)))
        End Sub

        <Fact>
        Public Sub SingletonServiceIsMadeOnceAndDestroyStartsAgain()
            ' getSingletonService is shared, so a second request returns the same instance.
            Dim first As MapService = ApplicationServices.getSingletonService(Of MapService)()
            Assert.Same(first, ApplicationServices.getSingletonService(Of MapService)())

            ' Destroy discards the cached singletons, so the next request builds a new MapService.
            ApplicationServices.Destroy()
            Assert.NotSame(first, ApplicationServices.getSingletonService(Of MapService)())
        End Sub

        <Fact>
        Public Sub DesignCodeIsChosenById()
            Dim service As New HDBDesignCode
            service.SetCodeAsString("ETAFR")
            Assert.Equal("ETAFR", DirectCast(service.Code, DesignCode).ID)

            ' An unknown ID leaves the previously chosen code (ETAFR) in place instead of clearing
            ' it.
            service.SetCodeAsString("unknown")
            Assert.Equal("ETAFR", DirectCast(service.Code, DesignCode).ID)
        End Sub

    End Class

End Namespace
