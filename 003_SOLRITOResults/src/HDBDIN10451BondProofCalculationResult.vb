' Captures a full set of bond-proof values from another IBondProofValues implementation at
' construction and exposes them again, read-only, through the same interface, so it can stand in
' for the computing object once the calculation is done. The constructor is the only writer: every
' measurement field is filled from the kernel's Clone of the matching value, the anchor count is
' copied as a plain Integer, and each property getter simply returns its field. The service
' container is used only by CalculationResultBase.
Imports SOLRITO.Contracts.Result
Imports SellaVia.Measurement
Imports SOLRITO.Contracts

Public Class HDBDIN10451BondProofCalculationResult
    Inherits CalculationResultBase
    Implements IBondProofValues

    ''' <summary>
    ''' Geometry and load values of the bond proof; each field mirrors the IBondProofValues property
    ''' of the matching name and is assigned once, in the constructor.
    ''' </summary>
    Dim m_lu As Linear
    Dim m_b As Linear
    Dim m_u As Linear
    Dim m_uStart As Linear
    Dim m_uEnd As Linear
    Dim m_z As Linear
    Dim m_Au As Surface
    Dim m_vEda As Distributedload
    Dim m_vEd As Distributedload
    Dim m_vEde As Distributedload
    Dim m_vRdMax As Distributedload
    Dim m_vRdC As Distributedload
    Dim m_vRdSySOLRITO As Distributedload
    Dim m_vRdSyMT As Distributedload
    Dim m_vRdSyZT1m As Distributedload

    ''' <summary>
    ''' Required values reported by the proof (the req_ members of the interface), filled the same
    ''' way as the fields above.
    ''' </summary>
    Dim m_reqVRdSyZT As Distributedload
    Dim m_reqDistanceZT As Linear
    Dim m_reqExtraVRdSySOLRITO As Distributedload
    Dim m_reqExtraSOLRITOAnchorCount As Integer
    Dim m_reqSOLRITODiameter As Linear

    ''' <summary>
    ''' A Nothing kernel, or any kernel property that returns Nothing, fails with a
    ''' NullReferenceException at the first Clone call, before the object is usable; the kernel
    ''' argument itself is never reassigned, so passing it ByRef leaves the caller's variable as it
    ''' was.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByRef kernel As IBondProofValues)
        MyBase.New(serviceContainer)
        m_lu = kernel.lu.Clone
        m_b = kernel.b.Clone
        m_u = kernel.u.Clone
        m_uStart = kernel.uStart.Clone
        m_uEnd = kernel.uEnd.Clone
        m_z = kernel.z.Clone
        m_Au = kernel.Au.Clone
        m_vEda = kernel.veda.Clone
        m_vEd = kernel.ved.Clone
        m_vEde = kernel.vede.Clone
        m_vRdMax = kernel.vrd_max.Clone
        m_vRdC = kernel.vRd_c.Clone
        ' The kernel's vRd_sy_HDB value lands in m_vRdSySOLRITO, and the vRd_sy_HDB property below
        ' reads it back from that field, so the differing names only meet inside this class.
        m_vRdSySOLRITO = kernel.vRd_sy_HDB.Clone
        m_vRdSyMT = kernel.vRd_sy_MT.Clone
        m_vRdSyZT1m = kernel.vRd_sy_ZT_1m.Clone
        m_reqVRdSyZT = kernel.req_vRd_sy_ZT.Clone
        m_reqDistanceZT = kernel.req_Distance_ZT.Clone
        m_reqExtraVRdSySOLRITO = kernel.req_ExtravRd_sy_HDB.Clone
        ' The extra anchor count is a value type, so it is copied directly with no Clone.
        m_reqExtraSOLRITOAnchorCount = kernel.req_ExtraHDBAnchorCount
        m_reqSOLRITODiameter = kernel.req_HDBDiameter.Clone
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Each getter returns the stored instance itself, so repeated reads hand out the same object
    ''' rather than a new one.
    ''' </summary>
    Public ReadOnly Property Au As Surface Implements IBondProofValues.Au
        Get
            Return m_Au
        End Get
    End Property

    Public ReadOnly Property b As Linear Implements IBondProofValues.b
        Get
            Return m_b
        End Get
    End Property

    Public ReadOnly Property lu As Linear Implements IBondProofValues.lu
        Get
            Return m_lu
        End Get
    End Property

    Public ReadOnly Property req_Distance_ZT As Linear Implements IBondProofValues.req_Distance_ZT
        Get
            Return m_reqDistanceZT
        End Get
    End Property

    Public ReadOnly Property req_ExtraHDBAnchorCount As Integer Implements IBondProofValues.req_ExtraHDBAnchorCount
        Get
            Return m_reqExtraSOLRITOAnchorCount
        End Get
    End Property

    Public ReadOnly Property req_ExtravRd_sy_HDB As Distributedload Implements IBondProofValues.req_ExtravRd_sy_HDB
        Get
            Return m_reqExtraVRdSySOLRITO
        End Get
    End Property

    Public ReadOnly Property req_HDBDiameter As Linear Implements IBondProofValues.req_HDBDiameter
        Get
            Return m_reqSOLRITODiameter
        End Get
    End Property

    Public ReadOnly Property req_vRd_sy_ZT As Distributedload Implements IBondProofValues.req_vRd_sy_ZT
        Get
            Return m_reqVRdSyZT
        End Get
    End Property

    Public ReadOnly Property u As Linear Implements IBondProofValues.u
        Get
            Return m_u
        End Get
    End Property

    Public ReadOnly Property uEnd As Linear Implements IBondProofValues.uEnd
        Get
            Return m_uEnd
        End Get
    End Property

    Public ReadOnly Property uStart As Linear Implements IBondProofValues.uStart
        Get
            Return m_uStart
        End Get
    End Property

    Public ReadOnly Property ved As Distributedload Implements IBondProofValues.ved
        Get
            Return m_vEd
        End Get
    End Property

    Public ReadOnly Property veda As Distributedload Implements IBondProofValues.veda
        Get
            Return m_vEda
        End Get
    End Property

    Public ReadOnly Property vede As Distributedload Implements IBondProofValues.vede
        Get
            Return m_vEde
        End Get
    End Property

    Public ReadOnly Property vRd_c As Distributedload Implements IBondProofValues.vRd_c
        Get
            Return m_vRdC
        End Get
    End Property

    Public ReadOnly Property vrd_max As Distributedload Implements IBondProofValues.vrd_max
        Get
            Return m_vRdMax
        End Get
    End Property

    Public ReadOnly Property vRd_sy_HDB As Distributedload Implements IBondProofValues.vRd_sy_HDB
        Get
            Return m_vRdSySOLRITO
        End Get
    End Property

    Public ReadOnly Property vRd_sy_MT As Distributedload Implements IBondProofValues.vRd_sy_MT
        Get
            Return m_vRdSyMT
        End Get
    End Property

    Public ReadOnly Property vRd_sy_ZT_1m As Distributedload Implements IBondProofValues.vRd_sy_ZT_1m
        Get
            Return m_vRdSyZT1m
        End Get
    End Property

    Public ReadOnly Property z As Linear Implements IBondProofValues.z
        Get
            Return m_z
        End Get
    End Property
#End Region

End Class
