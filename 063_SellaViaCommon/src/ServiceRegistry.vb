''' <summary>
''' Registry behind IApplicationServices. A lookup returns the most recently added service that is
''' of the asked type (class, interface or base interface), so a service added later replaces an
''' earlier one for every type they share; Nothing when none fits.
''' </summary>
Public Class ServiceRegistry
    Implements IApplicationServices

    Private ReadOnly m_services As New List(Of IService)

    ''' <summary>The services in the order they were added.</summary>
    Public ReadOnly Property Services As IEnumerable(Of IService)
        Get
            Return m_services.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Adding a service that is already held moves it to the end (it wins again). Services are
    ''' told apart by reference: a service that is a DependencyObject cannot be compared by Equals
    ''' under Mono.
    ''' </summary>
    Public Sub AddService(ByVal service As IService) Implements IApplicationServices.AddService
        If service Is Nothing Then Throw New ArgumentNullException(NameOf(service))
        m_services.RemoveAll(Function(s) s Is service)
        m_services.Add(service)
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is Nothing Then Throw New ArgumentNullException(NameOf(serviceType))
        For i As Integer = m_services.Count - 1 To 0 Step -1
            If serviceType.IsInstanceOfType(m_services(i)) Then Return m_services(i)
        Next
        Return Nothing
    End Function

End Class
