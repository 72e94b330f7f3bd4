Imports System.IO
Imports System.Reflection
Imports SellaVia.Common

''' <summary>
''' The program's service container. The first GetInstance fills it with the service of every
''' IServiceFactory and every class marked as a service in the program's assemblies; a lookup
''' returns the service added last that fits the asked type.
''' </summary>
Public Class ApplicationServices
    Inherits ServiceRegistry
    Implements Contracts.IApplicationService

    Private Shared s_instance As ApplicationServices
    Private Shared ReadOnly s_lock As New Object
    Private ReadOnly m_runtime As Contracts.ApplicationRuntime
    Private m_assemblies As Assembly() = New Assembly() {}

    Public Sub New(runtime As Contracts.ApplicationRuntime)
        m_runtime = runtime
    End Sub

    Public Shared ReadOnly Property Instance As ApplicationServices
        Get
            Return GetInstance()
        End Get
    End Property

    Public Shared Function GetInstance() As ApplicationServices
        SyncLock s_lock
            If s_instance Is Nothing Then
                Dim services As New ApplicationServices(Contracts.ApplicationRuntime.Production)
                s_instance = services
                services.LoadServices(ProgramAssemblies())
            End If
            Return s_instance
        End SyncLock
    End Function

    ''' <summary>
    ''' The registered service of type T; a class of T that is a service but not registered yet is
    ''' made once and registered.
    ''' </summary>
    Public Shared Function getSingletonService(Of T As Class)() As T
        Dim services As ApplicationServices = GetInstance()
        Dim service As T = TryCast(services.GetService(GetType(T)), T)
        If service Is Nothing AndAlso IsCreatable(GetType(T)) Then
            service = DirectCast(Activator.CreateInstance(GetType(T)), T)
            services.AddService(DirectCast(service, IService))
            TryCast(service, Contracts.IService)?.OnApplicationServiceLoadFinished(services)
        End If
        Return service
    End Function

    ''' <summary>
    ''' Disposes the services of the running container; the next GetInstance starts a new one.
    ''' </summary>
    Public Shared Sub Destroy()
        Dim services As ApplicationServices
        SyncLock s_lock
            services = s_instance
            s_instance = Nothing
        End SyncLock
        If services IsNot Nothing Then services.Dispose()
    End Sub

    Public ReadOnly Property CurrentRuntime As Contracts.ApplicationRuntime Implements Contracts.IApplicationService.CurrentRuntime
        Get
            Return m_runtime
        End Get
    End Property

    ''' <summary>
    ''' As the registry; asked for the container's own interface (036 makes its update runtime
    ''' through it), the container answers itself.
    ''' </summary>
    Public Shadows Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(Contracts.IApplicationService) Then Return Me
        Return MyBase.GetService(serviceType)
    End Function

    ''' <summary>
    ''' A separate container with new services from the same assemblies.
    ''' </summary>
    Public Function CreateNewRuntime() As Contracts.IApplicationService Implements Contracts.IApplicationService.CreateNewRuntime
        Dim services As New ApplicationServices(m_runtime)
        services.LoadServices(m_assemblies)
        Return services
    End Function

    ''' <summary>
    ''' Registers the service of every IServiceFactory and every class marked with the Service
    ''' attribute in the assemblies, then tells each service that the loading is finished.
    ''' </summary>
    Public Sub LoadServices(assemblies As IEnumerable(Of Assembly))
        m_assemblies = m_assemblies.Union(assemblies).ToArray()
        For Each type As Type In assemblies.SelectMany(AddressOf LoadableTypes)
            If type.IsAbstract OrElse type.IsInterface OrElse type.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            If GetType(IServiceFactory).IsAssignableFrom(type) Then
                Dim service As IService = Nothing
                ' Like a type that cannot be loaded, a service whose fields cannot be loaded on this
                ' machine (a WPF view where no WPF is installed) is no service.
                Try
                    service = DirectCast(Activator.CreateInstance(type), IServiceFactory).CreateService()
                Catch ex As TypeLoadException
                End Try
                If service IsNot Nothing Then AddService(service)
            ElseIf IsCreatable(type) AndAlso type.GetCustomAttributes(GetType(Contracts.ServiceAttribute), False).Length > 0 Then
                AddService(DirectCast(Activator.CreateInstance(type), IService))
            End If
        Next
        For Each service As Contracts.IService In Services.OfType(Of Contracts.IService)().ToList()
            service.OnApplicationServiceLoadFinished(Me)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each service As IDisposable In Services.OfType(Of IDisposable)().Reverse().ToList()
            service.Dispose()
        Next
    End Sub

    Private Shared Function IsCreatable(type As Type) As Boolean
        Return type.IsClass AndAlso Not type.IsAbstract AndAlso GetType(IService).IsAssignableFrom(type) AndAlso type.GetConstructor(Type.EmptyTypes) IsNot Nothing
    End Function

    Private Shared Function LoadableTypes(assembly As Assembly) As IEnumerable(Of Type)
        Dim types As IEnumerable(Of Type)
        Try
            types = assembly.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing)
        End Try
        Return types.Where(AddressOf CanLoad)
    End Function

    ''' <summary>
    ''' A type whose base or fields cannot be loaded on this machine (e.g. a WPF view model where no
    ''' WPF is installed) is no service either.
    ''' </summary>
    Private Shared Function CanLoad(type As Type) As Boolean
        Try
            Return GetType(IService).IsAssignableFrom(type) OrElse True
        Catch ex As TypeLoadException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The assemblies of the program folder that build on SellaVia.Common, by file name as Windows
    ''' lists a folder: their services are told in this order that the loading is finished, and so
    ''' join the view controller in it. The calculation service (SOLRITOCalculation) switches the
    ''' kernel calculation on a change of the model before the load increase and the validation
    ''' read it; Mono lists a folder in the order of its directory entries.
    ''' </summary>
    Private Shared Function ProgramAssemblies() As IEnumerable(Of Assembly)
        Dim commonName As String = GetType(IService).Assembly.GetName().Name
        Dim result As New List(Of Assembly)
        Dim files = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).Concat(Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase))
        For Each file As String In files
            Try
                Dim assembly As Assembly = Assembly.LoadFrom(file)
                If assembly.GetReferencedAssemblies().Any(Function(a) a.Name = commonName) Then result.Add(assembly)
            Catch ex As Exception When TypeOf ex Is BadImageFormatException OrElse TypeOf ex Is FileLoadException
            End Try
        Next
        Return result
    End Function

End Class
