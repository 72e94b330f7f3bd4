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

    ''' <summary>
    ''' The enum fields start at their first member until set or loaded.
    ''' </summary>
    Private m_boundProofType As EBondProofTypes
    Private m_latticeGriderOrientation As EnumDictionary.LatticeGriderOrientation
    ''' <summary>
    ''' One Distributedload instance owned by the part for its whole life; the property reads and
    ''' writes it in any unit the caller gives, while the XML always uses N/mm².
    ''' </summary>
    Private ReadOnly m_deductibleLoad As New Distributedload
    ''' <summary>
    ''' The only field that does not start at its type's default: intermediate rails are allowed
    ''' until turned off.
    ''' </summary>
    Private m_intermediaRailsAllow As Boolean = True

    Public Sub New()
        MyBase.New("BondProof")
    End Sub

    Public Property BoundProofType As EBondProofTypes
        Get
            Return m_boundProofType
        End Get
        Set(value As EBondProofTypes)
            ' The literal name given here is also the key GetXMLValues writes.
            SetValue(m_boundProofType, value, "BoundProofType")
        End Set
    End Property

    ''' <summary>The load that may be deducted in the joint.</summary>
    Public Property DeductibleLoad(unit As MeasurementUnit(Of Distributedload)) As Double
        Get
            ' Converts the stored load to the asked unit; e.g. 0.05 N/mm² read in kN/m² gives 50.
            Return m_deductibleLoad.Value(unit)
        End Get
        Set(value As Double)
            ' The field is ReadOnly, so this overload sets the value inside the measurement in the
            ' given unit instead of replacing the object.
            SetValue(m_deductibleLoad, unit, value, "DeductibleLoad")
        End Set
    End Property

    ''' <summary>Whether intermediate rails may be placed.</summary>
    Public Property IntermediaRailsAllow As Boolean
        Get
            ' True for a new part, and also the fallback when a file has no IntermediaRailsAllow
            ' key, provided nothing set it to False before loading.
            Return m_intermediaRailsAllow
        End Get
        Set(value As Boolean)
            SetValue(m_intermediaRailsAllow, value, "IntermediaRailsAllow")
        End Set
    End Property

    ''' <summary>Whether the lattice girders run horizontally or vertically in the plan.</summary>
    Public Property LatticeGriderOrientation As EnumDictionary.LatticeGriderOrientation
        Get
            Return m_latticeGriderOrientation
        End Get
        Set(value As EnumDictionary.LatticeGriderOrientation)
            SetValue(m_latticeGriderOrientation, value, "LatticeGriderOrientation")
        End Set
    End Property

    ''' <summary>The lattice girder for the serviceability check of the joint.</summary>
    Public ReadOnly Property LatticeGriderServiceability As New LatticeGrider("LatticeGriderServiceability")

    ''' <summary>The lattice girder taken against shear in the joint.</summary>
    Public ReadOnly Property LatticeGriderAgainstShear As New LatticeGrider("LatticeGriderAgainstShear")

    ''' <summary>
    ''' Delegates to the base PositionPart comparison; an IBondProof that is not a PositionPart
    ''' reaches it as Nothing.
    ''' </summary>
    Public Overloads Function Equals(bondProof As IBondProof) As Boolean Implements IBondProof.Equals
        Return MyBase.Equals(TryCast(bondProof, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        ' Scalars first, then each lattice girder's values wrapped in an element named after its
        ' property; DeductibleLoad is always written in N/mm² whatever unit the user sees.
        Return ValueString("BoundProofType", m_boundProofType) & ValueString("DeductibleLoad", m_deductibleLoad.Value(Distributedload.N_mm2)) &
               ValueString("IntermediaRailsAllow", m_intermediaRailsAllow) & ValueString("LatticeGriderOrientation", m_latticeGriderOrientation) &
               "<LatticeGriderServiceability>" & LatticeGriderServiceability.GetXMLValues() & "</LatticeGriderServiceability>" &
               "<LatticeGriderAgainstShear>" & LatticeGriderAgainstShear.GetXMLValues() & "</LatticeGriderAgainstShear>"
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        ' A missing node leaves all values, the two girders included, as they are.
        If xmlNode Is Nothing Then Return
        m_boundProofType = ReadValue(xmlNode, "BoundProofType", m_boundProofType)
        ' Read back in N/mm², the unit it was written in; the current value is the fallback when
        ' the key is absent.
        m_deductibleLoad.Value(Distributedload.N_mm2) = ReadValue(xmlNode, "DeductibleLoad", m_deductibleLoad.Value(Distributedload.N_mm2))
        m_intermediaRailsAllow = ReadValue(xmlNode, "IntermediaRailsAllow", m_intermediaRailsAllow)
        m_latticeGriderOrientation = ReadValue(xmlNode, "LatticeGriderOrientation", m_latticeGriderOrientation)
        ' Each girder reads its own child element; if that element is absent, SelectSingleNode
        ' returns Nothing and the girder is handed Nothing.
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

    ''' <summary>
    ''' The enum and flag fields start at their first member or False until set or loaded.
    ''' </summary>
    Private m_directionOfLoad As EDirectionOfLoad
    Private m_directionOfFDB As ELatticeGirderDirection
    Private m_jointParallelToFDB As Boolean
    Private m_jointPerpendicularToFDB As Boolean
    Private m_jointHorizontalAlignment As EJointHorizontalAlignment
    Private m_jointVerticalAlignment As EJointVerticalAlignment
    Private m_surfaceRoughness As Pririra.Contracts.ESurfaceRoughness

    Public Sub New()
        MyBase.New("Pririra")
        ' Both lengths are measurement properties created through NewMeasurement with a name, a
        ' start value of 0 and the unit mm, not private fields set by SetValue like the options
        ' above.
        UpperLoopOfDiagonals = NewMeasurement("UpperLoopOfDiagonals", 0, Linear.mm)
        DistanceToFaceOfColumn = NewMeasurement("DistanceToFaceOfColumn", 0, Linear.mm)
    End Sub

    ''' <summary>The direction of the lattice girders to the edge of the slab.</summary>
    Public Property DirectionOfFDB As ELatticeGirderDirection
        Get
            ' Direction of the lattice girders, saved and loaded under the key DirectionOfFDB.
            Return m_directionOfFDB
        End Get
        Set(value As ELatticeGirderDirection)
            SetValue(m_directionOfFDB, value, "DirectionOfFDB")
        End Set
    End Property

    ''' <summary>Whether the slab has a joint parallel to the lattice girders.</summary>
    Public Property JointParallelToFDB As Boolean
        Get
            Return m_jointParallelToFDB
        End Get
        Set(value As Boolean)
            SetValue(m_jointParallelToFDB, value, "JointParallelToFDB")
        End Set
    End Property

    ''' <summary>Whether the slab has a joint perpendicular to the lattice girders.</summary>
    Public Property JointPerpendicularToFDB As Boolean
        Get
            Return m_jointPerpendicularToFDB
        End Get
        Set(value As Boolean)
            SetValue(m_jointPerpendicularToFDB, value, "JointPerpendicularToFDB")
        End Set
    End Property

    Public Property JointHorizontalAlignment As EJointHorizontalAlignment
        Get
            Return m_jointHorizontalAlignment
        End Get
        Set(value As EJointHorizontalAlignment)
            SetValue(m_jointHorizontalAlignment, value, "JointHorizontalAlignment")
        End Set
    End Property

    Public Property JointVerticalAlignment As EJointVerticalAlignment
        Get
            Return m_jointVerticalAlignment
        End Get
        Set(value As EJointVerticalAlignment)
            SetValue(m_jointVerticalAlignment, value, "JointVerticalAlignment")
        End Set
    End Property

    ''' <summary>The roughness of the joint between the precast slab and the in-situ concrete.</summary>
    Public Property SurfaceRoughness As Pririra.Contracts.ESurfaceRoughness
        Get
            Return m_surfaceRoughness
        End Get
        Set(value As Pririra.Contracts.ESurfaceRoughness)
            SetValue(m_surfaceRoughness, value, "SurfaceRoughness")
        End Set
    End Property

    ''' <summary>How far the upper loops of the diagonals reach above the upper chord.</summary>
    Public ReadOnly Property UpperLoopOfDiagonals As IMeasurementProperty(Of Linear)

    ''' <summary>The distance of the first lattice girder from the face of the column.</summary>
    Public ReadOnly Property DistanceToFaceOfColumn As IMeasurementProperty(Of Linear)

    ''' <summary>
    ''' DirectionOfLoad and Equals are the only members marked as implementing IPririra; the other
    ''' options are plain public members of this class.
    ''' </summary>
    Public Property DirectionOfLoad As EDirectionOfLoad Implements IPririra.DirectionOfLoad
        Get
            Return m_directionOfLoad
        End Get
        Set(value As EDirectionOfLoad)
            SetValue(m_directionOfLoad, value, "DirectionOfLoad")
        End Set
    End Property

    ''' <summary>
    ''' Same base comparison as BondProof.Equals; an IPririra that is not a PositionPart reaches it
    ''' as Nothing.
    ''' </summary>
    Public Overloads Function Equals(pririra As IPririra) As Boolean Implements IPririra.Equals
        Return MyBase.Equals(TryCast(pririra, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        ' The two lengths are written in mm; the output of GetInputXMLValues comes last and is
        ' read back by SetInputXMLValues.
        Return ValueString("DirectionOfLoad", m_directionOfLoad) & ValueString("DirectionOfFDB", m_directionOfFDB) &
               ValueString("JointParallelToFDB", m_jointParallelToFDB) & ValueString("JointPerpendicularToFDB", m_jointPerpendicularToFDB) &
               ValueString("JointHorizontalAlignment", m_jointHorizontalAlignment) & ValueString("JointVerticalAlignment", m_jointVerticalAlignment) &
               ValueString("UpperLoopOfDiagonals", UpperLoopOfDiagonals(Linear.mm)) & ValueString("DistanceToFaceOfColumn", DistanceToFaceOfColumn(Linear.mm)) &
               ValueString("SurfaceRoughness", m_surfaceRoughness) & GetInputXMLValues()
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        ' A missing node changes nothing, including what SetInputXMLValues would have read.
        If xmlNode Is Nothing Then Return
        ' Fields are assigned directly, so loading raises no change; each current value is the
        ' fallback for a missing key.
        m_directionOfLoad = ReadValue(xmlNode, "DirectionOfLoad", m_directionOfLoad)
        m_directionOfFDB = ReadValue(xmlNode, "DirectionOfFDB", m_directionOfFDB)
        m_jointParallelToFDB = ReadValue(xmlNode, "JointParallelToFDB", m_jointParallelToFDB)
        m_jointPerpendicularToFDB = ReadValue(xmlNode, "JointPerpendicularToFDB", m_jointPerpendicularToFDB)
        m_jointHorizontalAlignment = ReadValue(xmlNode, "JointHorizontalAlignment", m_jointHorizontalAlignment)
        m_jointVerticalAlignment = ReadValue(xmlNode, "JointVerticalAlignment", m_jointVerticalAlignment)
        m_surfaceRoughness = ReadValue(xmlNode, "SurfaceRoughness", m_surfaceRoughness)
        ' The lengths are read in mm, the unit they were written in; reading them in cm would
        ' scale them, e.g. a stored 30 would become 300 mm.
        UpperLoopOfDiagonals(Linear.mm) = ReadValue(xmlNode, "UpperLoopOfDiagonals", UpperLoopOfDiagonals(Linear.mm))
        DistanceToFaceOfColumn(Linear.mm) = ReadValue(xmlNode, "DistanceToFaceOfColumn", DistanceToFaceOfColumn(Linear.mm))
        ' Runs whenever the node exists, even if none of the keys above were found, since only a
        ' missing node returns early.
        SetInputXMLValues(xmlNode)
    End Sub

End Class
