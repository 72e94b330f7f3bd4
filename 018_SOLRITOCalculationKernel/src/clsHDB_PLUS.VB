Public Class clsHDB_PLUS

    Private m_active As Boolean = False
    Private m_SelectNeighborElement As Boolean
    Private m_VNoLimit As Boolean
    Private m_Is3Stud As Boolean
    Private m_HDBcompleteAs2er3er As Boolean
    Private m_PLUS_SIA262 As clsHDB_PLUS_SIA262 = New clsHDB_PLUS_SIA262
    Private m_PLUS_DIN1045_1 As clsHDB_PLUS_DIN1045_1 = New clsHDB_PLUS_DIN1045_1

    Private m_serviceContainer As SOLRITO.Contracts.IApplicationService
    Private m_calculationKernelService As CalculationKernelServices

    Public Sub New(serviceContainer As SOLRITO.Contracts.IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
        GetSettings()
    End Sub

    '---------------------- 16.11.2009 ----------------------
    '---------------------- 11.09.2009 ----------------------
    '----------------
    'Neu: SelectNeighborElement
    'Neu: Is3Stud

    Public Property HDBcompleteAs2er3er() As Boolean
        Get
            Return m_HDBcompleteAs2er3er
        End Get
        Set(ByVal Value As Boolean)
            m_HDBcompleteAs2er3er = Value
        End Set
    End Property

    Public Property Is3Stud() As Boolean
        Get
            Return m_Is3Stud
        End Get
        Set(ByVal Value As Boolean)
            m_Is3Stud = Value
        End Set
    End Property

    Public Property VNoLimit() As Boolean
        Get
            Return m_VNoLimit
        End Get
        Set(ByVal Value As Boolean)
            m_VNoLimit = Value
        End Set
    End Property

    Public ReadOnly Property SIA262() As clsHDB_PLUS_SIA262
        Get
            SIA262 = m_PLUS_SIA262
        End Get
    End Property

    Public ReadOnly Property DIN1045_1() As clsHDB_PLUS_DIN1045_1
        Get
            DIN1045_1 = m_PLUS_DIN1045_1
        End Get
    End Property

    ReadOnly Property KeyNumber() As Integer
        Get
            Return 284
        End Get
    End Property

    Property active() As Boolean
        Get
            Return m_active
        End Get
        Set(ByVal Value As Boolean)
            m_active = Value
        End Set
    End Property

    Public Property SelectNeighborElement() As Boolean
        Get
            SelectNeighborElement = m_SelectNeighborElement
        End Get
        Set(ByVal Value As Boolean)
            m_SelectNeighborElement = Value
        End Set
    End Property
#Region "Get/Save Settings"

    Private Sub GetSettings()

        m_VNoLimit = False
        m_SelectNeighborElement = False
        m_Is3Stud = False
        m_HDBcompleteAs2er3er = True

    End Sub

    Private Sub SaveSettings()

    End Sub
#End Region
End Class
