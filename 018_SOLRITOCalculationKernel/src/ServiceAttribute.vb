''' <summary>
''' Attribute to mark classes whose instances are created and managed by the CalculationKernelService.
''' </summary>
<AttributeUsage(AttributeTargets.Class,
            AllowMultiple:=False,
            Inherited:=False)>
Public Class ServiceAttribute
    Inherits Attribute
    Private m_promote As Boolean = False
    Private m_lazyCreation As Boolean = True

    ''' <summary>
    ''' Keeps the defaults: lazy creation on, promotion off.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Argument order is lazyCreation first, then promote, unlike the field order.
    ''' </summary>
    Public Sub New(ByVal lazyCreation As Boolean, ByVal promote As Boolean)
        m_promote = promote
        m_lazyCreation = lazyCreation
    End Sub

    ''' <summary>
    ''' Gets/sets the flag that indicates whether the service will be promoted
    ''' to all type's bases and bound to the appropriate base type. Default is false.
    ''' </summary>
    Public Property Promote As Boolean
        Get
            Return m_promote
        End Get
        Set(value As Boolean)
            m_promote = value
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the flag that indicates that the service is created on the first request.
    ''' Else it is or created on the startup or at the first statical/member call. Default is true.
    ''' </summary>
    Public Property LazyCreation As Boolean
        Get
            Return m_lazyCreation
        End Get
        Set(value As Boolean)
            m_lazyCreation = value
        End Set
    End Property
End Class
