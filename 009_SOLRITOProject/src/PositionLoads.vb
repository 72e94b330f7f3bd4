Imports System.Text
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The static and the dynamic load of a position; their changes are passed on as they are raised.
''' </summary>
<Serializable>
Public Class PositionLoads
    Inherits PositionPart
    Implements ILoads

    ''' <summary>
    ''' The base is named "Loads". Auto-property initializers run after MyBase.New and before the
    ''' rest of this body, so both loads already exist when their handlers are attached. Each change
    ''' a load raises is then passed through Forward.
    ''' </summary>
    Public Sub New()
        MyBase.New("Loads")
        AddHandler StaticLoad.PropertyChanged, AddressOf Forward
        AddHandler DynamicLoad.PropertyChanged, AddressOf Forward
    End Sub

    ''' <summary>
    ''' Read-only and created once, so the handler attached in the constructor stays bound to this
    ''' instance for the object's whole life.
    ''' </summary>
    Public ReadOnly Property StaticLoad As New StaticLoad

    Public ReadOnly Property DynamicLoad As New DynamicLoad

    ''' <summary>Gives both loads the calculation option of the design code.</summary>
    Public Sub FillComponentList(designCode As String)
        StaticLoad.CalcOptions.FillComponentList(designCode)
        DynamicLoad.CalcOptions.FillComponentList(designCode)
    End Sub

    ''' <summary>
    ''' Casts to PositionPart and uses the base comparison. An ILoads that does not derive from
    ''' PositionPart reaches the base Equals as Nothing.
    ''' </summary>
    Public Overloads Function Equals(loads As ILoads) As Boolean Implements ILoads.Equals
        Return MyBase.Equals(TryCast(loads, PositionPart))
    End Function

    ''' <summary>
    ''' Each load's values go inside its own element: Static for the static load, Dynamic for the
    ''' dynamic one. SetXMLValues finds them again by these exact names, so the tags here and there
    ''' must stay the same.
    ''' </summary>
    Public Overrides Function GetXMLValues() As String
        Return "<Static>" & StaticLoad.GetXMLValues() & "</Static><Dynamic>" & DynamicLoad.GetXMLValues() & "</Dynamic>"
    End Function

    ''' <summary>
    ''' If a Static or Dynamic child is missing, SelectSingleNode returns Nothing. That load's
    ''' SetXMLValues then returns at once and keeps its current values.
    ''' </summary>
    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        StaticLoad.SetXMLValues(xmlNode.SelectSingleNode("Static"))
        DynamicLoad.SetXMLValues(xmlNode.SelectSingleNode("Dynamic"))
    End Sub

End Class

''' <summary>
''' The static load: punching shear force VEd, moments, ground pressure, load increase and the
''' options of the calculation. Changes are raised as "StaticLoad.Name" (M_Y as "StaticLoad.My").
''' </summary>
<Serializable>
Public Class StaticLoad
    Inherits PositionPart

    ''' <summary>
    ''' These measurement objects are read-only references, but the values inside them change. The
    ''' setters and SetXMLValues write into the same instances.
    ''' </summary>
    Private ReadOnly m_vEd As New Pointload
    Private ReadOnly m_mx As New PointMoment
    Private ReadOnly m_my As New PointMoment
    Private ReadOnly m_sigma0 As New Distributedload
    Private ReadOnly m_sigma0Earthquake As New Distributedload
    ''' <summary>
    ''' Eccentricity in x. The y eccentricity is kept separately in m_eOutOfCenterY.
    ''' </summary>
    Private ReadOnly m_eOutOfCenter As New Linear
    Private ReadOnly m_eOutOfCenterY As New Linear
    Private m_loadIncreasePercent As Double
    Private m_isMoment As Boolean
    Private m_isLoadDin4149 As Boolean
    Private m_isSigma0Auto As Boolean
    Private m_isSigma0AutoEarthquake As Boolean
    ''' <summary>
    ''' Four spans, indexed 0 to 3. They match s_spanNames and the properties lx1, lx2, ly1 and ly2,
    ''' so index 2 is ly1 both in the accessors and in the XML.
    ''' </summary>
    Private ReadOnly m_spans As Linear() = {New Linear, New Linear, New Linear, New Linear}
    ''' <summary>
    ''' These names serve as XML tags and as change names. Reordering them would swap spans when a
    ''' file is loaded.
    ''' </summary>
    Private Shared ReadOnly s_spanNames As String() = {"lx1", "lx2", "ly1", "ly2"}

    Public Sub New()
        MyBase.New("StaticLoad")
        ' The earthquake punching shear force starts at 0 kN. It is a measurement property,
        ' indexed by unit, and has no backing field here.
        PunchingShearforceEarthquake = NewMeasurement("PunchingShearforceEarthquake", 0, Pointload.kN)
        ' Changes to the calculation options travel up through Forward, the same way the loads'
        ' changes reach PositionLoads.
        AddHandler CalcOptions.PropertyChanged, AddressOf Forward
    End Sub

    ''' <summary>
    ''' The getter converts the stored force into the unit asked for. The setter hands the value and
    ''' its unit to SetValue under the name "VEd".
    ''' </summary>
    Public Property VEd(unit As MeasurementUnit(Of Pointload)) As Double
        Get
            Return m_vEd.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_vEd, unit, value, "VEd")
        End Set
    End Property

    Public Property Mx(unit As MeasurementUnit(Of PointMoment)) As Double
        Get
            Return m_mx.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_mx, unit, value, "Mx")
        End Set
    End Property

    ''' <summary>
    ''' The change name is "My", not "M_Y", which matches the XML tag used in GetXMLValues and
    ''' SetXMLValues.
    ''' </summary>
    Public Property M_Y(unit As MeasurementUnit(Of PointMoment)) As Double
        Get
            Return m_my.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_my, unit, value, "My")
        End Set
    End Property

    ''' <summary>Ground pressure under a footing.</summary>
    Public Property Sigma0(unit As MeasurementUnit(Of Distributedload)) As Double
        Get
            Return m_sigma0.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_sigma0, unit, value, "Sigma0")
        End Set
    End Property

    Public Property Sigma0Earthquake(unit As MeasurementUnit(Of Distributedload)) As Double
        Get
            Return m_sigma0Earthquake.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_sigma0Earthquake, unit, value, "Sigma0Earthquake")
        End Set
    End Property

    ''' <summary>Eccentricity of the load in x and y.</summary>
    Public Property eOutOfCenter(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_eOutOfCenter.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_eOutOfCenter, unit, value, "eOutOfCenter")
        End Set
    End Property

    Public Property eOutOfCenterY(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_eOutOfCenterY.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_eOutOfCenterY, unit, value, "eOutOfCenterY")
        End Set
    End Property

    Public ReadOnly Property PunchingShearforceEarthquake As IMeasurementProperty(Of Pointload)

    ''' <summary>Spans next to the column, left and right (x) and below and above (y).</summary>
    Public Property lx1(unit As MeasurementUnit(Of Linear)) As Double
        Get
            ' Index 0 in m_spans is lx1. The setter and the XML loop reach the same slot.
            Return m_spans(0).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_spans(0), unit, value, "lx1")
        End Set
    End Property

    Public Property lx2(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_spans(1).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_spans(1), unit, value, "lx2")
        End Set
    End Property

    Public Property ly1(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_spans(2).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_spans(2), unit, value, "ly1")
        End Set
    End Property

    Public Property ly2(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_spans(3).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_spans(3), unit, value, "ly2")
        End Set
    End Property

    ''' <summary>Load increase in percent, e.g. 15 for a factor of 1.15.</summary>
    Public Property LoadIncreasePercent As Double
        Get
            Return m_loadIncreasePercent
        End Get
        Set(value As Double)
            SetValue(m_loadIncreasePercent, value, "LoadIncreasePercent")
        End Set
    End Property

    ''' <summary>True: moments are entered; False: eccentricities.</summary>
    Public Property IsMoment As Boolean
        Get
            Return m_isMoment
        End Get
        Set(value As Boolean)
            SetValue(m_isMoment, value, "IsMoment")
        End Set
    End Property

    Public Property IsLoadDin4149 As Boolean
        Get
            Return m_isLoadDin4149
        End Get
        Set(value As Boolean)
            SetValue(m_isLoadDin4149, value, "IsLoadDin4149")
        End Set
    End Property

    Public Property IsSigma0Auto As Boolean
        Get
            Return m_isSigma0Auto
        End Get
        Set(value As Boolean)
            SetValue(m_isSigma0Auto, value, "IsSigma0Auto")
        End Set
    End Property

    Public Property IsSigma0AutoEarthquake As Boolean
        Get
            Return m_isSigma0AutoEarthquake
        End Get
        Set(value As Boolean)
            SetValue(m_isSigma0AutoEarthquake, value, "IsSigma0AutoEarthquake")
        End Set
    End Property

    Public ReadOnly Property CalcOptions As New CalcOptions

    ''' <summary>
    ''' Every measurement is written in a fixed unit: kN, kNm, kN/m², mm. The stored file therefore
    ''' does not depend on the units the caller works in. For example, a VEd set as 0.5 MN is
    ''' written as 500.
    ''' </summary>
    Public Overrides Function GetXMLValues() As String
        Dim sb As New StringBuilder
        sb.Append(ValueString("VEd", m_vEd.Value(Pointload.kN)))
        sb.Append(ValueString("Mx", m_mx.Value(PointMoment.kNm)))
        sb.Append(ValueString("My", m_my.Value(PointMoment.kNm)))
        sb.Append(ValueString("Sigma0", m_sigma0.Value(Distributedload.kN_m2)))
        sb.Append(ValueString("Sigma0Earthquake", m_sigma0Earthquake.Value(Distributedload.kN_m2)))
        sb.Append(ValueString("eOutOfCenter", m_eOutOfCenter.Value(Linear.mm)))
        sb.Append(ValueString("eOutOfCenterY", m_eOutOfCenterY.Value(Linear.mm)))
        ' The earthquake force is read through its unit indexer in kN, just like the stored loads.
        sb.Append(ValueString("PunchingShearforceEarthquake", PunchingShearforceEarthquake(Pointload.kN)))
        sb.Append(ValueString("LoadIncreasePercent", m_loadIncreasePercent))
        sb.Append(ValueString("IsMoment", m_isMoment))
        sb.Append(ValueString("IsLoadDin4149", m_isLoadDin4149))
        sb.Append(ValueString("IsSigma0Auto", m_isSigma0Auto))
        sb.Append(ValueString("IsSigma0AutoEarthquake", m_isSigma0AutoEarthquake))
        ' The spans are written in the order of s_spanNames: lx1, lx2, ly1, ly2.
        For i As Integer = 0 To 3
            sb.Append(ValueString(s_spanNames(i), m_spans(i).Value(Linear.mm)))
        Next
        ' The calculation options are appended flat into the same node, with no wrapping element.
        ' SetXMLValues therefore reads them from that same node.
        sb.Append(CalcOptions.GetXMLValues())
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Each ReadValue gets the current value as its fallback, so a tag absent from the node leaves
    ''' that value as it is. This lets older files with fewer tags still load. The values are
    ''' written into the fields directly, not through the property setters, so SetValue is not
    ''' called for them.
    ''' </summary>
    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        ' Read in kN, the same unit GetXMLValues writes. A mismatch between the two units would
        ' scale the loaded value.
        m_vEd.Value(Pointload.kN) = ReadValue(xmlNode, "VEd", m_vEd.Value(Pointload.kN))
        m_mx.Value(PointMoment.kNm) = ReadValue(xmlNode, "Mx", m_mx.Value(PointMoment.kNm))
        m_my.Value(PointMoment.kNm) = ReadValue(xmlNode, "My", m_my.Value(PointMoment.kNm))
        m_sigma0.Value(Distributedload.kN_m2) = ReadValue(xmlNode, "Sigma0", m_sigma0.Value(Distributedload.kN_m2))
        m_sigma0Earthquake.Value(Distributedload.kN_m2) = ReadValue(xmlNode, "Sigma0Earthquake", m_sigma0Earthquake.Value(Distributedload.kN_m2))
        m_eOutOfCenter.Value(Linear.mm) = ReadValue(xmlNode, "eOutOfCenter", m_eOutOfCenter.Value(Linear.mm))
        m_eOutOfCenterY.Value(Linear.mm) = ReadValue(xmlNode, "eOutOfCenterY", m_eOutOfCenterY.Value(Linear.mm))
        ' The earthquake force is restored through its indexer in kN, the same unit used when it
        ' was written.
        PunchingShearforceEarthquake(Pointload.kN) = ReadValue(xmlNode, "PunchingShearforceEarthquake", PunchingShearforceEarthquake(Pointload.kN))
        m_loadIncreasePercent = ReadValue(xmlNode, "LoadIncreasePercent", m_loadIncreasePercent)
        m_isMoment = ReadValue(xmlNode, "IsMoment", m_isMoment)
        m_isLoadDin4149 = ReadValue(xmlNode, "IsLoadDin4149", m_isLoadDin4149)
        m_isSigma0Auto = ReadValue(xmlNode, "IsSigma0Auto", m_isSigma0Auto)
        m_isSigma0AutoEarthquake = ReadValue(xmlNode, "IsSigma0AutoEarthquake", m_isSigma0AutoEarthquake)
        ' Index i pairs each tag in s_spanNames with its slot in m_spans, the same pairing
        ' GetXMLValues uses.
        For i As Integer = 0 To 3
            m_spans(i).Value(Linear.mm) = ReadValue(xmlNode, s_spanNames(i), m_spans(i).Value(Linear.mm))
        Next
        ' The same node is passed on, because GetXMLValues appended the option values directly
        ' after the load values.
        CalcOptions.SetXMLValues(xmlNode)
    End Sub

End Class

''' <summary>
''' The dynamic (fatigue) load: the largest and the smallest VEd and their load increase.
''' Changes are raised as "DynamicLoad.Name".
''' </summary>
<Serializable>
Public Class DynamicLoad
    Inherits PositionPart

    ''' <summary>
    ''' The upper and lower design shear forces of the fatigue check, each stored as a Pointload
    ''' measurement.
    ''' </summary>
    Private ReadOnly m_vEdMax As New Pointload
    Private ReadOnly m_vEdMin As New Pointload
    ''' <summary>
    ''' This percentage belongs to the dynamic load alone and is separate from the static load's
    ''' LoadIncreasePercent. Its change name and XML tag are "dynLoadIncreasePercent".
    ''' </summary>
    Private m_loadIncreasePercent As Double

    Public Sub New()
        MyBase.New("DynamicLoad")
        ' These options are separate from the static load's, so each load can hold its own
        ' calculation options. Their changes are forwarded as well.
        AddHandler CalcOptions.PropertyChanged, AddressOf Forward
    End Sub

    ''' <summary>
    ''' The getter converts into the requested unit. The setter reports the change as "VEdMax".
    ''' </summary>
    Public Property VEdMax(unit As MeasurementUnit(Of Pointload)) As Double
        Get
            Return m_vEdMax.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_vEdMax, unit, value, "VEdMax")
        End Set
    End Property

    ''' <summary>
    ''' Handled like VEdMax, but the change is reported as "VEdMin".
    ''' </summary>
    Public Property VEdMin(unit As MeasurementUnit(Of Pointload)) As Double
        Get
            Return m_vEdMin.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_vEdMin, unit, value, "VEdMin")
        End Set
    End Property

    Public Property dynLoadIncreasePercent As Double
        Get
            Return m_loadIncreasePercent
        End Get
        Set(value As Double)
            SetValue(m_loadIncreasePercent, value, "dynLoadIncreasePercent")
        End Set
    End Property

    Public ReadOnly Property CalcOptions As New CalcOptions

    Public Overrides Function GetXMLValues() As String
        ' Both forces are written in kN, followed by the percentage and then the option values,
        ' all flat in one node.
        Return ValueString("VEdMax", m_vEdMax.Value(Pointload.kN)) & ValueString("VEdMin", m_vEdMin.Value(Pointload.kN)) &
               ValueString("dynLoadIncreasePercent", m_loadIncreasePercent) & CalcOptions.GetXMLValues()
    End Function

    ''' <summary>
    ''' Missing tags keep their current values, because the current value is passed to ReadValue as
    ''' the fallback. The options are read from the same node, matching GetXMLValues.
    ''' </summary>
    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_vEdMax.Value(Pointload.kN) = ReadValue(xmlNode, "VEdMax", m_vEdMax.Value(Pointload.kN))
        m_vEdMin.Value(Pointload.kN) = ReadValue(xmlNode, "VEdMin", m_vEdMin.Value(Pointload.kN))
        m_loadIncreasePercent = ReadValue(xmlNode, "dynLoadIncreasePercent", m_loadIncreasePercent)
        CalcOptions.SetXMLValues(xmlNode)
    End Sub

End Class
