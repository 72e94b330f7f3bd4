''' <summary>
''' Holds the Qdyn, QdynMin and beta values as read-only strings, together with a selectable basis
''' for them, and maps each basis to a display label. Reading the basis asks the calculation kernel
''' service for the column object and lets the column's case override the stored choice, so the
''' basis reported can differ from the last value assigned.
''' </summary>
Public Class clsHDB_QdynData
    Private m_Qdyn As String
    Private m_QdynMin As String
    Private m_BETA As String
    Private m_Basis As SOLRITO.Contracts.EnumDictionary.QdynBasis

    Private m_serviceContainer As SOLRITO.Contracts.IApplicationService
    Private m_calculationKernelService As CalculationKernelServices

    Public Sub New(serviceContainer As SOLRITO.Contracts.IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService

        ' DIN 1045-1 is the default until a basis is set.
        m_Basis = SOLRITO.Contracts.EnumDictionary.QdynBasis.DIN_1045_1
    End Sub
    Public ReadOnly Property Qdyn() As String
        Get
            Qdyn = m_Qdyn
        End Get
    End Property
    Public ReadOnly Property QdynMin() As String
        Get
            Dim temp As String
            temp = m_QdynMin
            QdynMin = temp
        End Get
    End Property
    Public ReadOnly Property beta() As String
        Get
            Dim temp As String
            temp = m_BETA
            beta = temp
        End Get
    End Property
    Public Property basis() As SOLRITO.Contracts.EnumDictionary.QdynBasis
        Get
            ' The column is fetched from the service on every read.
            Dim ST As clsSOLRITO_Stütze
            ' If the service returns Nothing, reading ST.Fall below raises a
            ' NullReferenceException.
            ST = CType(m_calculationKernelService.GetService(GetType(clsSOLRITO_Stütze)), clsSOLRITO_Stütze)
            ' For fall1 and fall5 the basis is always DIN 1045-1. The stored choice is kept and
            ' returns for the other cases.
            If ST.Fall = "fall1" Or ST.Fall = "fall5" Then
                basis = Contracts.EnumDictionary.QdynBasis.DIN_1045_1
            Else
                basis = m_Basis
            End If

        End Get
        Set(ByVal Value As SOLRITO.Contracts.EnumDictionary.QdynBasis)
            ' The value is stored whatever the current case, so a basis set while the case is
            ' fall1 takes effect once the case changes.
            m_Basis = Value
        End Set
    End Property
    ''' <summary>
    ''' As the default property, obj(QdynBasis.H525) gives "Heft 525". Any other integer cast to the
    ''' enum falls to "unbekannt!?".
    ''' </summary>
    Default Public ReadOnly Property BasisString(ByVal basisValue As SOLRITO.Contracts.EnumDictionary.QdynBasis) As String
        Get
            Select Case basisValue
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.DIN_1045_1
                    BasisString = "DIN 1045-1"
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.H525
                    BasisString = "Heft 525"
                Case SOLRITO.Contracts.EnumDictionary.QdynBasis.ZUL
                    BasisString = "HDB-Zulassung"
                Case Else
                    BasisString = "unbekannt!?"
            End Select
        End Get
    End Property

End Class
