Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The slab (or footing) around the column: type, thickness, static heights, concrete covers,
''' concrete, reinforcement ratio and the design code's material options. Changes are raised as
''' "Slab.Name"; the covers as "Slab.co" and "Slab.cu".
''' </summary>
<Serializable>
Public Class Slab
    Inherits PositionPart
    Implements ISlab

    Private m_slabType As EnumDictionary.SlabTyp
    Private m_concrete As String = String.Empty
    Private m_steel As ESteelGrad
    ''' <summary>
    ''' The grain size starts at 16 mm. These Linear fields are ReadOnly, so GrainSize, LX, LY and
    ''' SetXMLValues change the value inside each object instead of replacing it.
    ''' </summary>
    Private ReadOnly m_grainSize As Linear = Linear.Create(16, Linear.mm)
    Private ReadOnly m_lx As New Linear
    Private ReadOnly m_ly As New Linear
    ''' <summary>
    ''' The constructor sets this to a rhoSimple, and every later provider arrives through
    ''' RhoProvider so that its events are forwarded.
    ''' </summary>
    Private m_rhoProvider As IRho
    Private m_reinforcementInput As EInputOptionsReinforcement
    Private ReadOnly m_materialOptions As New HDBMaterialOptions
    Private m_scaleFactorManually As Double = 1.0
    Private m_isScaleFactorManually As Boolean

    Public Sub New()
        MyBase.New("Slab")
        ' The defaults are 300 mm thick, 250 mm static heights in both directions, 30 mm covers
        ' and a footing size of 0 mm.
        h = NewMeasurement("h", 300, Linear.mm)
        dm = NewMeasurement("dm", 250, Linear.mm)
        DmY = NewMeasurement("DmY", 250, Linear.mm)
        Co = NewMeasurement("co", 30, Linear.mm)
        Cu = NewMeasurement("cu", 30, Linear.mm)
        SingleFoundationLX = NewMeasurement("SingleFoundationLX", 0, Linear.mm)
        SingleFoundationLY = NewMeasurement("SingleFoundationLY", 0, Linear.mm)
        ' This goes through the property rather than the field, so the first provider's changes
        ' are forwarded like those of any later one.
        RhoProvider = New rhoSimple
        AddHandler m_materialOptions.PropertyChanged, AddressOf Forward
        ' The slab listens to its own changes. A new static height thus reaches a computed
        ' reinforcement ratio without each setter having to know the provider.
        AddHandler PropertyChanged, AddressOf OnStaticHeightChanged
    End Sub

    ''' <summary>A computed ratio follows the slab's static heights.</summary>
    Private Sub OnStaticHeightChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Only providers derived from RhoCalculationBase compute a ratio from the heights, and
        ' only changes of dm or DmY matter. For example, setting dm to 260 mm raises "Slab.dm",
        ' the provider gets 260 and 250 mm and recalculates.
        Dim calculated = TryCast(m_rhoProvider, RhoCalculationBase)
        If calculated Is Nothing OrElse (e.PropertyName <> "Slab.dm" AndAlso e.PropertyName <> "Slab.DmY") Then Return
        ' Both heights are copied whichever one changed, so the provider never holds a stale value
        ' of the other.
        calculated.dm(Linear.mm) = dm(Linear.mm)
        calculated.dmY(Linear.mm) = DmY(Linear.mm)
        calculated.RohCalculation()
    End Sub

    Public Property SlabType As EnumDictionary.SlabTyp Implements IBaseSlab.SlabType
        Get
            Return m_slabType
        End Get
        Set(value As EnumDictionary.SlabTyp)
            SetValue(m_slabType, value, "SlabType")
        End Set
    End Property

    ''' <summary>Slab thickness.</summary>
    Public ReadOnly Property h As IMeasurementProperty(Of Linear) Implements ISlab.h

    ''' <summary>Mean static height; in y where DmY differs.</summary>
    Public ReadOnly Property dm As IMeasurementProperty(Of Linear) Implements ISlab.dm

    Public ReadOnly Property DmY As IMeasurementProperty(Of Linear) Implements ISlab.DmY

    ''' <summary>Concrete cover on top.</summary>
    Public ReadOnly Property Co As IMeasurementProperty(Of Linear) Implements IBaseSlab.Co

    ''' <summary>Concrete cover at the bottom.</summary>
    Public ReadOnly Property Cu As IMeasurementProperty(Of Linear) Implements IBaseSlab.Cu

    ''' <summary>Plan size of a single footing.</summary>
    Public ReadOnly Property SingleFoundationLX As IMeasurementProperty(Of Linear)

    Public ReadOnly Property SingleFoundationLY As IMeasurementProperty(Of Linear)

    ''' <summary>The concrete grade's name, e.g. "C25/30".</summary>
    Public Property Concrete As String
        Get
            Return m_concrete
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so GetXMLValues and comparisons never meet
            ' Nothing.
            SetValue(m_concrete, If(value, String.Empty), "Concrete")
        End Set
    End Property

    ''' <summary>The grade of the slab's reinforcing steel.</summary>
    Public Property Steel As ESteelGrad
        Get
            Return m_steel
        End Get
        Set(value As ESteelGrad)
            SetValue(m_steel, value, "Steel")
        End Set
    End Property

    ''' <summary>
    ''' The length is stored once and read or written in any linear unit the caller passes. Writing
    ''' 20 with Linear.mm and reading with Linear.mm gives 20.
    ''' </summary>
    Public Property GrainSize(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_grainSize.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_grainSize, unit, value, "GrainSize")
        End Set
    End Property

    ''' <summary>Spans of the slab.</summary>
    Public Property LX(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_lx.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_lx, unit, value, "LX")
        End Set
    End Property

    Public Property LY(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_ly.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_ly, unit, value, "LY")
        End Set
    End Property

    ''' <summary>Gives the reinforcement ratio in the way ReinforcementInputOptionIndex chose.</summary>
    Public Property RhoProvider As IRho
        Get
            Return m_rhoProvider
        End Get
        Set(value As IRho)
            ' Assigning the same provider again raises nothing.
            If m_rhoProvider Is value Then Return
            ' The old provider's handler is removed so that a replaced provider no longer raises
            ' changes as the slab's.
            If m_rhoProvider IsNot Nothing Then RemoveHandler m_rhoProvider.PropertyChanged, AddressOf Forward
            m_rhoProvider = value
            If m_rhoProvider IsNot Nothing Then AddHandler m_rhoProvider.PropertyChanged, AddressOf Forward
            OnPropertyChanged("RhoProvider")
        End Set
    End Property

    ''' <summary>
    ''' How the reinforcement is entered; a new way gets its own RhoProvider (rhoSimple, reinfArea,
    ''' BarCountAndDiameter, BarDistanceAndDiameter) with the slab's static heights.
    ''' </summary>
    Public Property ReinforcementInputOptionIndex As EInputOptionsReinforcement
        Get
            Return m_reinforcementInput
        End Get
        Set(value As EInputOptionsReinforcement)
            ' Choosing the current way again keeps the existing provider with the values entered
            ' in it.
            If m_reinforcementInput = value Then Return
            Dim provider As IRho
            Select Case value
                Case EInputOptionsReinforcement.Area : provider = New reinfArea
                Case EInputOptionsReinforcement.BarCountAndDiameter : provider = New BarCountAndDiameter
                Case EInputOptionsReinforcement.BarDistanceAndDiameter : provider = New BarDistanceAndDiameter
                ' Any other value, the simple input among them, gets a rhoSimple.
                Case Else : provider = New rhoSimple
            End Select
            ' A computing provider receives the slab's current heights before it is attached, so
            ' it does not start with heights of its own.
            Dim calculated = TryCast(provider, RhoCalculationBase)
            If calculated IsNot Nothing Then
                calculated.dm(Linear.mm) = dm(Linear.mm)
                calculated.dmY(Linear.mm) = DmY(Linear.mm)
            End If
            ' The provider is replaced before the index changes. Listeners to
            ' "ReinforcementInputOptionIndex" therefore already find the new provider.
            RhoProvider = provider
            SetValue(m_reinforcementInput, value, "ReinforcementInputOptionIndex")
        End Set
    End Property

    Public ReadOnly Property MaterialOptions As HDBMaterialOptions
        Get
            Return m_materialOptions
        End Get
    End Property

    Public Property ScaleFactorManually As Double
        Get
            Return m_scaleFactorManually
        End Get
        Set(value As Double)
            SetValue(m_scaleFactorManually, value, "ScaleFactorManually")
        End Set
    End Property

    Public Property IsScaleFactorManually As Boolean
        Get
            Return m_isScaleFactorManually
        End Get
        Set(value As Boolean)
            SetValue(m_isScaleFactorManually, value, "IsScaleFactorManually")
        End Set
    End Property

    ''' <summary>Takes the material options of the design code and geometry case.</summary>
    Public Sub FillComponentList(designCode As String, geometryCase As Integer)
        m_materialOptions.FillComponentList(designCode, geometryCase)
    End Sub

    Public Overrides Function GetXMLValues() As String
        Dim sb As New StringBuilder
        sb.Append(ValueString("SlabType", m_slabType))
        ' Every length is written in millimetres under its name in Lengths, and so are GrainSize,
        ' LX and LY.
        For Each pair In Lengths()
            sb.Append(ValueString(pair.Key, pair.Value(Linear.mm)))
        Next
        sb.Append(ValueString("Concrete", m_concrete))
        sb.Append(ValueString("Steel", m_steel))
        sb.Append(ValueString("GrainSize", m_grainSize.Value(Linear.mm)))
        sb.Append(ValueString("LX", m_lx.Value(Linear.mm)))
        sb.Append(ValueString("LY", m_ly.Value(Linear.mm)))
        sb.Append(ValueString("ReinforcementInputOptionIndex", m_reinforcementInput))
        sb.Append(ValueString("ScaleFactorManually", m_scaleFactorManually))
        sb.Append(ValueString("IsScaleFactorManually", m_isScaleFactorManually))
        If m_rhoProvider IsNot Nothing Then
            ' The provider is written with its full type name, from which SetXMLValues makes it
            ' again.
            sb.AppendFormat("<RhoProvider type=""{0}"">", m_rhoProvider.GetType().FullName).Append(m_rhoProvider.GetXMLValues()).Append("</RhoProvider>")
        End If
        ' The material options are appended last, inside the same element as the slab's values.
        sb.Append(m_materialOptions.GetXMLValues())
        Return sb.ToString()
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        ' Each ReadValue is given the current value as its default, so a missing element keeps
        ' what the slab holds. The fields are written directly, not through the properties.
        m_slabType = ReadValue(xmlNode, "SlabType", m_slabType)
        For Each pair In Lengths()
            pair.Value(Linear.mm) = ReadValue(xmlNode, pair.Key, pair.Value(Linear.mm))
        Next
        m_concrete = ReadValue(xmlNode, "Concrete", m_concrete)
        m_steel = ReadValue(xmlNode, "Steel", m_steel)
        m_grainSize.Value(Linear.mm) = ReadValue(xmlNode, "GrainSize", m_grainSize.Value(Linear.mm))
        m_lx.Value(Linear.mm) = ReadValue(xmlNode, "LX", m_lx.Value(Linear.mm))
        m_ly.Value(Linear.mm) = ReadValue(xmlNode, "LY", m_ly.Value(Linear.mm))
        ' Only the index is restored here, without making a provider for it; the provider comes
        ' from the RhoProvider element below.
        m_reinforcementInput = ReadValue(xmlNode, "ReinforcementInputOptionIndex", m_reinforcementInput)
        m_scaleFactorManually = ReadValue(xmlNode, "ScaleFactorManually", m_scaleFactorManually)
        m_isScaleFactorManually = ReadValue(xmlNode, "IsScaleFactorManually", m_isScaleFactorManually)
        Dim rhoNode As XmlNode = xmlNode.SelectSingleNode("RhoProvider")
        If rhoNode IsNot Nothing Then
            ' The provider is made again from its type; a type this program lacks keeps the current one.
            Dim rhoType As Type = GetType(Slab).Assembly.GetType(rhoNode.Attributes("type")?.Value, False)
            ' Only types of this assembly that implement IRho are made, through their
            ' parameterless constructor. Assigning through RhoProvider moves the forwarding
            ' handler to the new provider.
            If rhoType IsNot Nothing AndAlso GetType(IRho).IsAssignableFrom(rhoType) Then RhoProvider = DirectCast(Activator.CreateInstance(rhoType), IRho)
        End If
        ' Without a RhoProvider node the current one reads its values from the slab itself.
        m_rhoProvider.SetXMLValues(If(rhoNode, xmlNode))
        ' The material options read their values from the same slab node that GetXMLValues wrote
        ' them into.
        m_materialOptions.SetXMLValues(xmlNode)
    End Sub

    ''' <summary>
    ''' The keys are the XML element names, so dm is written and read as "Dm" while its changes are
    ''' raised as "Slab.dm". A new dictionary is built on each call. Reading looks each element up
    ''' by name, so the order of the entries does not matter when loading.
    ''' </summary>
    Private Function Lengths() As Dictionary(Of String, IMeasurementProperty(Of Linear))
        Return New Dictionary(Of String, IMeasurementProperty(Of Linear)) From {
            {"h", h}, {"Dm", dm}, {"DmY", DmY}, {"co", Co}, {"cu", Cu},
            {"SingleFoundationLX", SingleFoundationLX}, {"SingleFoundationLY", SingleFoundationLY}}
    End Function

End Class
