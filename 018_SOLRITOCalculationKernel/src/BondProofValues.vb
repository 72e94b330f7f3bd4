Imports SellaVia.Measurement
Imports SOLRITO.Contracts

''' <summary>
''' One row of the bond proof (composite joint of a slab with lattice girders) for a strip of
''' width b at distance lu from the column. The kernel hands the values in its base units
''' (mm, mm², N/mm²) in the order of IBondProofValues.
''' </summary>
<Serializable>
Public Class BondProofValues
    Implements IBondProofValues

    ''' <summary>
    ''' The values are stored as bare numbers in the kernel's base units, and a unit is attached
    ''' only when a property is read. These are the fields that serialization writes. They are
    ''' ReadOnly and set only in the constructor, so a row cannot change after it is made.
    ''' </summary>
    Private ReadOnly m_lu, m_b, m_u, m_uStart, m_uEnd, m_Au As Double
    Private ReadOnly m_veda, m_ved, m_vede, m_vrd_max, m_vRd_c As Double
    Private ReadOnly m_vRd_sy_HDB, m_vRd_sy_MT, m_vRd_sy_ZT_1m, m_req_vRd_sy_ZT, m_req_Distance_ZT As Double
    Private ReadOnly m_req_ExtravRd_sy_HDB As Double
    ''' <summary>
    ''' This is the only value kept as a plain count; its property returns it as it is, without a
    ''' unit.
    ''' </summary>
    Private ReadOnly m_req_ExtraHDBAnchorCount As Integer
    Private ReadOnly m_req_HDBDiameter As Double
    Private ReadOnly m_z As Double

    ''' <summary>
    ''' The constructor takes twenty positional parameters, and nineteen of them are Double. A call
    ''' that swaps two of them still compiles, so callers must pass every value in exactly this
    ''' order.
    ''' </summary>
    Public Sub New(lu As Double, b As Double, u As Double, uStart As Double, uEnd As Double, Au As Double,
                   veda As Double, ved As Double, vede As Double, vrd_max As Double, vRd_c As Double,
                   vRd_sy_HDB As Double, vRd_sy_MT As Double, vRd_sy_ZT_1m As Double, req_vRd_sy_ZT As Double,
                   req_Distance_ZT As Double, req_ExtravRd_sy_HDB As Double, req_ExtraHDBAnchorCount As Integer,
                   req_HDBDiameter As Double, z As Double)
        ' The values are copied one to one, with no check or conversion. Zero or negative values
        ' pass through to the properties unchanged.
        m_lu = lu : m_b = b : m_u = u : m_uStart = uStart : m_uEnd = uEnd : m_Au = Au
        m_veda = veda : m_ved = ved : m_vede = vede : m_vrd_max = vrd_max : m_vRd_c = vRd_c
        m_vRd_sy_HDB = vRd_sy_HDB : m_vRd_sy_MT = vRd_sy_MT : m_vRd_sy_ZT_1m = vRd_sy_ZT_1m
        m_req_vRd_sy_ZT = req_vRd_sy_ZT : m_req_Distance_ZT = req_Distance_ZT
        m_req_ExtravRd_sy_HDB = req_ExtravRd_sy_HDB : m_req_ExtraHDBAnchorCount = req_ExtraHDBAnchorCount
        m_req_HDBDiameter = req_HDBDiameter : m_z = z
    End Sub

    ''' <summary>
    ''' Each read builds a new Linear from the stored number and tags it as millimetres. Nothing is
    ''' converted here, so a value handed in another unit would be mislabelled rather than changed.
    ''' </summary>
    Public ReadOnly Property lu As Linear Implements IBondProofValues.lu
        Get
            Return Linear.Create(m_lu, Linear.mm)
        End Get
    End Property
    Public ReadOnly Property b As Linear Implements IBondProofValues.b
        Get
            Return Linear.Create(m_b, Linear.mm)
        End Get
    End Property
    Public ReadOnly Property u As Linear Implements IBondProofValues.u
        Get
            Return Linear.Create(m_u, Linear.mm)
        End Get
    End Property
    Public ReadOnly Property uStart As Linear Implements IBondProofValues.uStart
        Get
            Return Linear.Create(m_uStart, Linear.mm)
        End Get
    End Property
    Public ReadOnly Property uEnd As Linear Implements IBondProofValues.uEnd
        Get
            Return Linear.Create(m_uEnd, Linear.mm)
        End Get
    End Property
    ''' <summary>
    ''' This is the one area value, tagged as square millimetres.
    ''' </summary>
    Public ReadOnly Property Au As Surface Implements IBondProofValues.Au
        Get
            Return Surface.Create(m_Au, Surface.mm2)
        End Get
    End Property
    ''' <summary>
    ''' This value is tagged as N/mm². The other nine Distributedload properties below are tagged
    ''' the same way.
    ''' </summary>
    Public ReadOnly Property veda As Distributedload Implements IBondProofValues.veda
        Get
            Return Distributedload.Create(m_veda, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property ved As Distributedload Implements IBondProofValues.ved
        Get
            Return Distributedload.Create(m_ved, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vede As Distributedload Implements IBondProofValues.vede
        Get
            Return Distributedload.Create(m_vede, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vrd_max As Distributedload Implements IBondProofValues.vrd_max
        Get
            Return Distributedload.Create(m_vrd_max, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vRd_c As Distributedload Implements IBondProofValues.vRd_c
        Get
            Return Distributedload.Create(m_vRd_c, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vRd_sy_HDB As Distributedload Implements IBondProofValues.vRd_sy_HDB
        Get
            Return Distributedload.Create(m_vRd_sy_HDB, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vRd_sy_MT As Distributedload Implements IBondProofValues.vRd_sy_MT
        Get
            Return Distributedload.Create(m_vRd_sy_MT, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property vRd_sy_ZT_1m As Distributedload Implements IBondProofValues.vRd_sy_ZT_1m
        Get
            Return Distributedload.Create(m_vRd_sy_ZT_1m, Distributedload.N_mm2)
        End Get
    End Property
    Public ReadOnly Property req_vRd_sy_ZT As Distributedload Implements IBondProofValues.req_vRd_sy_ZT
        Get
            Return Distributedload.Create(m_req_vRd_sy_ZT, Distributedload.N_mm2)
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other req_ values apart from req_HDBDiameter, this one is a length, so it is
    ''' tagged in millimetres.
    ''' </summary>
    Public ReadOnly Property req_Distance_ZT As Linear Implements IBondProofValues.req_Distance_ZT
        Get
            Return Linear.Create(m_req_Distance_ZT, Linear.mm)
        End Get
    End Property
    Public ReadOnly Property req_ExtravRd_sy_HDB As Distributedload Implements IBondProofValues.req_ExtravRd_sy_HDB
        Get
            Return Distributedload.Create(m_req_ExtravRd_sy_HDB, Distributedload.N_mm2)
        End Get
    End Property
    ''' <summary>
    ''' The count is returned unchanged, and a caller that needs it as a quantity must wrap it
    ''' itself.
    ''' </summary>
    Public ReadOnly Property req_ExtraHDBAnchorCount As Integer Implements IBondProofValues.req_ExtraHDBAnchorCount
        Get
            Return m_req_ExtraHDBAnchorCount
        End Get
    End Property
    ''' <summary>
    ''' This is a length in millimetres, not a stress like req_ExtravRd_sy_HDB.
    ''' </summary>
    Public ReadOnly Property req_HDBDiameter As Linear Implements IBondProofValues.req_HDBDiameter
        Get
            Return Linear.Create(m_req_HDBDiameter, Linear.mm)
        End Get
    End Property
    ''' <summary>
    ''' Also a length in millimetres. With lu, b, u, uStart, uEnd, req_Distance_ZT and
    ''' req_HDBDiameter it is one of eight values returned as Linear.
    ''' </summary>
    Public ReadOnly Property z As Linear Implements IBondProofValues.z
        Get
            Return Linear.Create(m_z, Linear.mm)
        End Get
    End Property
End Class
