Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' A lattice girder of the bond proof (BondProof.LatticeGriderServiceability and
''' .LatticeGriderAgainstShear): its type, diagonal inclination and bar diameter, width, spacing
''' r and steel strength, or, when it is not calculated, its design resistance vRd,sy.
''' Changes are raised as "Name.Property".
''' </summary>
<Serializable>
Public Class LatticeGrider
    Inherits PositionPart
    Implements ILatticeGrider

    Private m_latticeGriderType As ELatticeGriderType
    ''' <summary>
    ''' Quantities are held in their measurement types and read or set in whatever unit the caller
    ''' passes. The XML always uses fixed units: degrees, mm and N/mm².
    ''' </summary>
    Private ReadOnly m_alfa As New Degree
    Private ReadOnly m_ds As New Linear
    Private ReadOnly m_b As New Linear
    Private ReadOnly m_r As New Linear
    Private ReadOnly m_fyk As New Distributedload
    Private ReadOnly m_vRdsy As New Distributedload
    Private m_isCalculated As Boolean
    Private ReadOnly m_height As New Linear
    Private m_inputInclinationDiagonalBar As EInputInclinationDiagonalBar

    ''' <summary>
    ''' The name is the only constructor argument; two girders in one bond proof need distinct names
    ''' so their raised changes can be told apart.
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Property LatticeGriderType As ELatticeGriderType Implements ILatticeGrider.LatticeGriderType
        Get
            Return m_latticeGriderType
        End Get
        Set(value As ELatticeGriderType)
            SetValue(m_latticeGriderType, value, "LatticeGriderType")
        End Set
    End Property

    ''' <summary>
    ''' Alfa is the class's default property, so grider(Degree.DEG) reads or sets the inclination;
    ''' the value is taken in the unit given, e.g. 45 with DEG stores 45°.
    ''' </summary>
    Default Public Property Alfa(unit As MeasurementUnit(Of Degree)) As Double Implements ILatticeGrider.Alfa
        Get
            Return m_alfa.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_alfa, unit, value, "Alfa")
        End Set
    End Property

    Public Property ds(unit As MeasurementUnit(Of Linear)) As Double Implements ILatticeGrider.ds
        Get
            Return m_ds.Value(unit)
        End Get
        Set(value As Double)
            ' ds, b, r and Height convert through the unit given: setting ds(Linear.cm) = 0.8
            ' stores 8 mm, which GetXMLValues writes as 8.
            SetValue(m_ds, unit, value, "ds")
        End Set
    End Property

    Public Property b(unit As MeasurementUnit(Of Linear)) As Double Implements ILatticeGrider.b
        Get
            Return m_b.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_b, unit, value, "b")
        End Set
    End Property

    Public Property r(unit As MeasurementUnit(Of Linear)) As Double Implements ILatticeGrider.r
        Get
            Return m_r.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_r, unit, value, "r")
        End Set
    End Property

    Public Property fyk(unit As MeasurementUnit(Of Distributedload)) As Double Implements ILatticeGrider.fyk
        Get
            Return m_fyk.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_fyk, unit, value, "fyk")
        End Set
    End Property

    ''' <summary>
    ''' vRdsy keeps its value whether or not IsCalculated is set, and both are written and read
    ''' back.
    ''' </summary>
    Public Property vRdsy(unit As MeasurementUnit(Of Distributedload)) As Double Implements ILatticeGrider.vRdsy
        Get
            Return m_vRdsy.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_vRdsy, unit, value, "vRdsy")
        End Set
    End Property

    ''' <summary>
    ''' This is set independently of the other members; nothing here clears vRdsy or the girder data
    ''' when it changes.
    ''' </summary>
    Public Property IsCalculated As Boolean Implements ILatticeGrider.IsCalculated
        Get
            Return m_isCalculated
        End Get
        Set(value As Boolean)
            SetValue(m_isCalculated, value, "IsCalculated")
        End Set
    End Property

    Public Property Height(unit As MeasurementUnit(Of Linear)) As Double Implements ILatticeGrider.Height
        Get
            Return m_height.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_height, unit, value, "Height")
        End Set
    End Property

    Public Property InputInclinationDiagonalBar As EInputInclinationDiagonalBar Implements ILatticeGrider.InputInclinationDiagonalBar
        Get
            Return m_inputInclinationDiagonalBar
        End Get
        Set(value As EInputInclinationDiagonalBar)
            SetValue(m_inputInclinationDiagonalBar, value, "InputInclinationDiagonalBar")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        ' Every quantity is written in one fixed unit, independent of the units the interface
        ' uses. SetXMLValues must read each one in the same unit, or values would be scaled on
        ' load.
        Return ValueString("LatticeGriderType", m_latticeGriderType) & ValueString("Alfa", m_alfa.Value(Degree.DEG)) &
               ValueString("ds", m_ds.Value(Linear.mm)) & ValueString("b", m_b.Value(Linear.mm)) & ValueString("r", m_r.Value(Linear.mm)) &
               ValueString("fyk", m_fyk.Value(Distributedload.N_mm2)) & ValueString("vRdsy", m_vRdsy.Value(Distributedload.N_mm2)) &
               ValueString("IsCalculated", m_isCalculated) & ValueString("Height", m_height.Value(Linear.mm)) &
               ValueString("InputInclinationDiagonalBar", m_inputInclinationDiagonalBar)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        ' A Nothing node leaves every value as it is.
        If xmlNode Is Nothing Then Return
        ' The current value goes to ReadValue as the fallback for its element. Results are
        ' assigned to the fields directly rather than through the properties, so loading does not
        ' pass through SetValue.
        m_latticeGriderType = ReadValue(xmlNode, "LatticeGriderType", m_latticeGriderType)
        m_alfa.Value(Degree.DEG) = ReadValue(xmlNode, "Alfa", m_alfa.Value(Degree.DEG))
        ' Read in mm, as written: a stored 8 becomes 8 mm, and ds(Linear.cm) then returns 0.8.
        m_ds.Value(Linear.mm) = ReadValue(xmlNode, "ds", m_ds.Value(Linear.mm))
        m_b.Value(Linear.mm) = ReadValue(xmlNode, "b", m_b.Value(Linear.mm))
        m_r.Value(Linear.mm) = ReadValue(xmlNode, "r", m_r.Value(Linear.mm))
        ' Both stresses are read in N/mm², matching GetXMLValues.
        m_fyk.Value(Distributedload.N_mm2) = ReadValue(xmlNode, "fyk", m_fyk.Value(Distributedload.N_mm2))
        m_vRdsy.Value(Distributedload.N_mm2) = ReadValue(xmlNode, "vRdsy", m_vRdsy.Value(Distributedload.N_mm2))
        ' Enum and Boolean members are read like the quantities, with the current value as
        ' fallback.
        m_isCalculated = ReadValue(xmlNode, "IsCalculated", m_isCalculated)
        m_height.Value(Linear.mm) = ReadValue(xmlNode, "Height", m_height.Value(Linear.mm))
        m_inputInclinationDiagonalBar = ReadValue(xmlNode, "InputInclinationDiagonalBar", m_inputInclinationDiagonalBar)
    End Sub

End Class
