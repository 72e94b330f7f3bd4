''' <summary>
''' Holds form-like settings for a calculation, each with a fixed default until set:
''' eHDBArt.HDB2er3er, eSlabTyp.CastInSituSlab, DIN4149 off, ManualElenemtCount and Ankerdurchmesser
''' 0, and an empty Combination. PL and ST fetch a clsSOLRITO_Platte and a clsSOLRITO_Stütze from
''' the kernel service on first read and cache them, so the constructor's calculationKernelService
''' must be set before either is read. A Nothing result is cached as Nothing, so the next read asks
''' the service again. txtQr reads ST and formats its Q as "N2", two decimals with group separators,
''' e.g. 1234.5 becomes "1,234.50" under an English culture.
''' </summary>
Public Class UIMock

#Region " Declarations "
    Private _PL As clsSOLRITO_Platte
    Private _ST As clsSOLRITO_Stütze

    Private m_SOLRITOArt As EnumDictionary.eHDBArt = EnumDictionary.eHDBArt.HDB2er3er
    Private m_SlabTyp As EnumDictionary.eSlabTyp = EnumDictionary.eSlabTyp.CastInSituSlab
    Private m_DIN4149 As Boolean = False
    Private m_ManualElenemtCount As Integer = 0
    Private m_Combination As String = String.Empty
    Private m_Ankerdurch As Integer = 0
    Private m_serviceContainer As Contracts.IApplicationService
    Private m_calculationKernelService As CalculationKernelServices
#End Region

    Public Sub New(ByVal serviceContainer As Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
    End Sub

#Region " Instance properties and methods "

    Public ReadOnly Property PL As clsSOLRITO_Platte
        Get
            If _PL Is Nothing Then
                _PL = m_calculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            End If

            Return _PL
        End Get
    End Property

    Protected ReadOnly Property ST As clsSOLRITO_Stütze
        Get
            If _ST Is Nothing Then
                _ST = m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            End If

            Return _ST
        End Get
    End Property

    Public Property Combination As String
        Get
            Return m_Combination
        End Get
        Set(value As String)
            m_Combination = value
        End Set
    End Property

    Public Property ManualElenemtCount As Integer
        Get
            Return m_ManualElenemtCount
        End Get
        Set(value As Integer)
            m_ManualElenemtCount = value
        End Set
    End Property

    Public ReadOnly Property txtQr As String
        Get
            Return ST.Q.ToString("N2")
        End Get
    End Property

    Public Property SOLRITOArt As EnumDictionary.eHDBArt
        Get
            Return m_SOLRITOArt
        End Get
        Set(value As EnumDictionary.eHDBArt)
            m_SOLRITOArt = value
        End Set
    End Property

    Public Property SlabTyp As EnumDictionary.eSlabTyp
        Get
            Return m_SlabTyp
        End Get
        Set(value As EnumDictionary.eSlabTyp)
            m_SlabTyp = value
        End Set
    End Property

    Public Property DIN4149 As Boolean
        Get
            Return m_DIN4149
        End Get
        Set(value As Boolean)
            m_DIN4149 = value
        End Set
    End Property

    Public Property Ankerdurchmesser As Integer
        Get
            Return m_Ankerdurch
        End Get
        Set(value As Integer)
            m_Ankerdurch = value
        End Set
    End Property

#End Region

#Region " Shared properties and methods "


#End Region

End Class
