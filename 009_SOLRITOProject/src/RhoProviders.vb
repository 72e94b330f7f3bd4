Imports System.Xml
Imports SellaVia.Measurement

''' <summary>
''' Reinforcement ratio (in %) from an area per metre of slab width in each direction: rho = as / (1 m * d);
''' the ratio of both directions is their geometric mean. Areas, bar counts and bar spacings share this
''' base, not one another: the kernel asks for each in its own terms, told apart by type.
''' </summary>
<Serializable>
Public MustInherit Class RhoAreaBase
    Inherits RhoCalculationBase

    ''' <summary>Area per metre of width in the x direction, in mm²/m.</summary>
    Protected MustOverride Function AreaX() As Double

    ''' <summary>
    ''' Area per metre of width in the y direction, in mm²/m; it is paired with m_dmY just as AreaX
    ''' is paired with m_dm.
    ''' </summary>
    Protected MustOverride Function AreaY() As Double

    ''' <summary>
    ''' Worked example: AreaX 565 mm²/m with dm 200 mm gives rhoX = 565 / (1000 * 200) * 100 =
    ''' 0.2825 %. With rhoY 0.2 %, rho = sqrt(0.2825 * 0.2) ≈ 0.2377 %. If either direction is 0 (no
    ''' area, or a depth of 0 or less), the combined rho is 0.
    ''' </summary>
    Public Overrides Sub RohCalculation()
        m_RohX = Ratio(AreaX(), m_dm.Value(Linear.mm))
        m_RohY = Ratio(AreaY(), m_dmY.Value(Linear.mm))
        m_Roh = Math.Sqrt(m_RohX * m_RohY)
    End Sub

    ''' <summary>
    ''' Recomputes the ratios before raising the change, so a listener reacting to the name (e.g.
    ''' "asX") already reads the new ratios.
    ''' </summary>
    Protected Sub Changed(name As String)
        RohCalculation()
        OnPropertyChanged(name)
    End Sub

    ''' <summary>
    ''' The derived classes set their own inputs first and call this last, because RohCalculation
    ''' reads AreaX and AreaY; reversing that order would compute the ratios from the values held
    ''' before the read. A missing dm or dmY reads as 0, which makes that direction's ratio 0.
    ''' </summary>
    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        m_dm.Value(Linear.mm) = Read(xmlNode, "dm")
        m_dmY.Value(Linear.mm) = Read(xmlNode, "dmY")
        RohCalculation()
    End Sub

    ''' <summary>
    ''' The area is in mm²/m and d in mm, so dividing by a 1000 mm strip gives a fraction, and * 100
    ''' turns it into a percentage. A depth of 0 or less returns 0 instead of dividing by it.
    ''' </summary>
    Private Shared Function Ratio(area As Double, d As Double) As Double
        Return If(d > 0, area / (1000 * d) * 100, 0)
    End Function

    ''' <summary>
    ''' Wraps all pairs in one Reinf element, the child that Read looks under, so writing and
    ''' reading must use the same names.
    ''' </summary>
    Protected Shared Function Values(ParamArray pairs() As (Name As String, Value As Double)) As String
        Return "<Reinf>" & String.Concat(pairs.Select(Function(p) SellaVia.XML.ValueString(p.Name, p.Value.ToString()))) & "</Reinf>"
    End Function

    ''' <summary>The value under the provider's Reinf child of the node; 0 when it is missing.</summary>
    Protected Shared Function Read(xmlNode As XmlNode, name As String) As Double
        ' The path is relative to the node passed in, so the caller must pass the node that holds
        ' the Reinf child, not the Reinf element itself.
        Return SellaVia.XML.GetAttributes(xmlNode?.SelectSingleNode("Reinf/" & name), "value", 0.0)
    End Function

End Class

''' <summary>
''' Reinforcement given as the areas asX and asY per metre of slab width.
''' </summary>
<Serializable>
Public Class reinfArea
    Inherits RhoAreaBase

    ''' <summary>
    ''' Stored as Surface; the properties convert to and from the caller's unit, while AreaX and
    ''' AreaY read in mm², the unit Ratio expects.
    ''' </summary>
    Private ReadOnly m_asX As New Surface
    Private ReadOnly m_asY As New Surface

    Public Property asX(unit As MeasurementUnit(Of Surface)) As Double
        Get
            Return m_asX.Value(unit)
        End Get
        Set(value As Double)
            ' The value is assigned without comparing it to the old one, so the change is raised
            ' and the ratios are recomputed even when the value is the same.
            m_asX.Value(unit) = value
            Changed("asX")
        End Set
    End Property

    Public Property asY(unit As MeasurementUnit(Of Surface)) As Double
        Get
            Return m_asY.Value(unit)
        End Get
        Set(value As Double)
            m_asY.Value(unit) = value
            Changed("asY")
        End Set
    End Property

    Protected Overrides Function AreaX() As Double
        Return m_asX.Value(Surface.mm2)
    End Function

    Protected Overrides Function AreaY() As Double
        Return m_asY.Value(Surface.mm2)
    End Function

    Public Overrides Function GetXMLValues() As String
        ' Each derived class writes dm and dmY itself, under the names the base SetXMLValues
        ' reads.
        Return Values(("dm", m_dm.Value(Linear.mm)), ("dmY", m_dmY.Value(Linear.mm)), ("asX", m_asX.Value(Surface.mm2)), ("asY", m_asY.Value(Surface.mm2)))
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        m_asX.Value(Surface.mm2) = Read(xmlNode, "asX")
        m_asY.Value(Surface.mm2) = Read(xmlNode, "asY")
        MyBase.SetXMLValues(xmlNode)
    End Sub

End Class

''' <summary>
''' Reinforcement given as bars of a diameter at a spacing in each direction.
''' </summary>
<Serializable>
Public Class BarDistanceAndDiameter
    Inherits RhoAreaBase

    Private ReadOnly m_diameterX As New Linear
    Private ReadOnly m_diameterY As New Linear
    Private ReadOnly m_distanceX As New Linear
    Private ReadOnly m_distanceY As New Linear

    Public Property DiameterX(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_diameterX.Value(unit)
        End Get
        Set(value As Double)
            m_diameterX.Value(unit) = value
            Changed("DiameterX")
        End Set
    End Property

    Public Property DiameterY(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_diameterY.Value(unit)
        End Get
        Set(value As Double)
            m_diameterY.Value(unit) = value
            Changed("DiameterY")
        End Set
    End Property

    Public Property BarDistanceX(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_distanceX.Value(unit)
        End Get
        Set(value As Double)
            m_distanceX.Value(unit) = value
            Changed("BarDistanceX")
        End Set
    End Property

    Public Property BarDistanceY(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_distanceY.Value(unit)
        End Get
        Set(value As Double)
            m_distanceY.Value(unit) = value
            Changed("BarDistanceY")
        End Set
    End Property

    Protected Overrides Function AreaX() As Double
        ' Example: diameter 12 mm at a spacing of 200 mm gives a bar area of π * 144 / 4 ≈ 113.1
        ' mm², and 1000 / 200 = 5 bars per metre, so 565.5 mm²/m. A spacing of 0 gives an area of
        ' 0.
        Return BarArea(m_diameterX) * PerMetre(m_distanceX)
    End Function

    Protected Overrides Function AreaY() As Double
        Return BarArea(m_diameterY) * PerMetre(m_distanceY)
    End Function

    Public Overrides Function GetXMLValues() As String
        Return Values(("dm", m_dm.Value(Linear.mm)), ("dmY", m_dmY.Value(Linear.mm)), ("DiameterX", m_diameterX.Value(Linear.mm)), ("DiameterY", m_diameterY.Value(Linear.mm)),
                      ("BarDistanceX", m_distanceX.Value(Linear.mm)), ("BarDistanceY", m_distanceY.Value(Linear.mm)))
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        m_diameterX.Value(Linear.mm) = Read(xmlNode, "DiameterX")
        m_diameterY.Value(Linear.mm) = Read(xmlNode, "DiameterY")
        m_distanceX.Value(Linear.mm) = Read(xmlNode, "BarDistanceX")
        m_distanceY.Value(Linear.mm) = Read(xmlNode, "BarDistanceY")
        MyBase.SetXMLValues(xmlNode)
    End Sub

    ''' <summary>
    ''' Friend, so BarCountAndDiameter uses the same circle area; a diameter in mm gives the area in
    ''' mm².
    ''' </summary>
    Friend Shared Function BarArea(diameter As Linear) As Double
        Return Math.PI * diameter.Value(Linear.mm) ^ 2 / 4
    End Function

    Private Shared Function PerMetre(distance As Linear) As Double
        ' 1000 mm divided by the spacing gives the bars per metre; a spacing of 0 or less gives 0
        ' instead of dividing by it.
        Return If(distance.Value(Linear.mm) > 0, 1000 / distance.Value(Linear.mm), 0)
    End Function

End Class

''' <summary>
''' Reinforcement given as a number of bars of a diameter per metre of width in each direction.
''' </summary>
<Serializable>
Public Class BarCountAndDiameter
    Inherits RhoAreaBase

    Private ReadOnly m_diameterX As New Linear
    Private ReadOnly m_diameterY As New Linear
    ''' <summary>
    ''' The counts are bars per metre of width, so count times bar area is already in mm²/m.
    ''' </summary>
    Private m_countX As Integer
    Private m_countY As Integer

    Public Property BarCountX As Integer
        Get
            Return m_countX
        End Get
        Set(value As Integer)
            m_countX = value
            Changed("BarCountX")
        End Set
    End Property

    ''' <summary>
    ''' The name is BarcountY with a lower-case c, and the same spelling is used for the change name
    ''' and the XML key, so the written and read keys must stay identical.
    ''' </summary>
    Public Property BarcountY As Integer
        Get
            Return m_countY
        End Get
        Set(value As Integer)
            m_countY = value
            Changed("BarcountY")
        End Set
    End Property

    Public Property DiameterX(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_diameterX.Value(unit)
        End Get
        Set(value As Double)
            m_diameterX.Value(unit) = value
            Changed("DiameterX")
        End Set
    End Property

    Public Property DiameterY(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_diameterY.Value(unit)
        End Get
        Set(value As Double)
            m_diameterY.Value(unit) = value
            Changed("DiameterY")
        End Set
    End Property

    Protected Overrides Function AreaX() As Double
        ' Example: 5 bars of 10 mm give 5 * 78.54 ≈ 392.7 mm²/m.
        Return m_countX * BarDistanceAndDiameter.BarArea(m_diameterX)
    End Function

    Protected Overrides Function AreaY() As Double
        Return m_countY * BarDistanceAndDiameter.BarArea(m_diameterY)
    End Function

    Public Overrides Function GetXMLValues() As String
        Return Values(("dm", m_dm.Value(Linear.mm)), ("dmY", m_dmY.Value(Linear.mm)), ("DiameterX", m_diameterX.Value(Linear.mm)), ("DiameterY", m_diameterY.Value(Linear.mm)),
                      ("BarCountX", m_countX), ("BarcountY", m_countY))
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        m_diameterX.Value(Linear.mm) = Read(xmlNode, "DiameterX")
        m_diameterY.Value(Linear.mm) = Read(xmlNode, "DiameterY")
        ' The counts come back as Double through Read; CInt rounds a fractional value to the
        ' nearest integer, with halves going to the even one, and a missing count reads as 0.
        m_countX = CInt(Read(xmlNode, "BarCountX"))
        m_countY = CInt(Read(xmlNode, "BarcountY"))
        MyBase.SetXMLValues(xmlNode)
    End Sub

End Class
