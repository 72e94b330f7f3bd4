Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The bond (shear joint) proof of a slab of precast elements with topping. Changes are raised as
''' "BondProof.Name".
''' </summary>
<Serializable>
Public Class BondProof
    Inherits PositionPart
    Implements IBondProof

    Private m_boundProofType As EBondProofTypes
    Private ReadOnly m_deductibleLoad As New Distributedload
    Private m_intermediaRailsAllow As Boolean = True

    Public Sub New()
        MyBase.New("BondProof")
    End Sub

    Public Property BoundProofType As EBondProofTypes
        Get
            Return m_boundProofType
        End Get
        Set(value As EBondProofTypes)
            SetValue(m_boundProofType, value, "BoundProofType")
        End Set
    End Property

    ''' <summary>The load that may be deducted in the joint.</summary>
    Public Property DeductibleLoad(unit As MeasurementUnit(Of Distributedload)) As Double
        Get
            Return m_deductibleLoad.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_deductibleLoad, unit, value, "DeductibleLoad")
        End Set
    End Property

    ''' <summary>Whether intermediate rails may be placed.</summary>
    Public Property IntermediaRailsAllow As Boolean
        Get
            Return m_intermediaRailsAllow
        End Get
        Set(value As Boolean)
            SetValue(m_intermediaRailsAllow, value, "IntermediaRailsAllow")
        End Set
    End Property

    ''' <summary>The lattice girder for the serviceability check of the joint.</summary>
    Public ReadOnly Property LatticeGriderServiceability As New LatticeGrider("LatticeGriderServiceability")

    ''' <summary>The lattice girder taken against shear in the joint.</summary>
    Public ReadOnly Property LatticeGriderAgainstShear As New LatticeGrider("LatticeGriderAgainstShear")

    Public Overloads Function Equals(bondProof As IBondProof) As Boolean Implements IBondProof.Equals
        Return MyBase.Equals(TryCast(bondProof, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        Return ValueString("BoundProofType", m_boundProofType) & ValueString("DeductibleLoad", m_deductibleLoad.Value(Distributedload.N_mm2)) &
               ValueString("IntermediaRailsAllow", m_intermediaRailsAllow) &
               "<LatticeGriderServiceability>" & LatticeGriderServiceability.GetXMLValues() & "</LatticeGriderServiceability>" &
               "<LatticeGriderAgainstShear>" & LatticeGriderAgainstShear.GetXMLValues() & "</LatticeGriderAgainstShear>"
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_boundProofType = ReadValue(xmlNode, "BoundProofType", m_boundProofType)
        m_deductibleLoad.Value(Distributedload.N_mm2) = ReadValue(xmlNode, "DeductibleLoad", m_deductibleLoad.Value(Distributedload.N_mm2))
        m_intermediaRailsAllow = ReadValue(xmlNode, "IntermediaRailsAllow", m_intermediaRailsAllow)
        LatticeGriderServiceability.SetXMLValues(xmlNode.SelectSingleNode("LatticeGriderServiceability"))
        LatticeGriderAgainstShear.SetXMLValues(xmlNode.SelectSingleNode("LatticeGriderAgainstShear"))
    End Sub

End Class

''' <summary>
''' The options of a position with lattice girders. Changes are raised as "Pririra.Name".
''' </summary>
<Serializable>
Public Class PririraOptions
    Inherits PositionPart
    Implements IPririra

    Private m_directionOfLoad As EDirectionOfLoad

    Public Sub New()
        MyBase.New("Pririra")
    End Sub

    Public Property DirectionOfLoad As EDirectionOfLoad Implements IPririra.DirectionOfLoad
        Get
            Return m_directionOfLoad
        End Get
        Set(value As EDirectionOfLoad)
            SetValue(m_directionOfLoad, value, "DirectionOfLoad")
        End Set
    End Property

    Public Overloads Function Equals(pririra As IPririra) As Boolean Implements IPririra.Equals
        Return MyBase.Equals(TryCast(pririra, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        Return ValueString("DirectionOfLoad", m_directionOfLoad)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_directionOfLoad = ReadValue(xmlNode, "DirectionOfLoad", m_directionOfLoad)
    End Sub

End Class
