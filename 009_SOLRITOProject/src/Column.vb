' Models a column's plan dimensions (a, b, c, e), two angles, a penetration depth, four edge flags
' and an auto-influence switch, with serialisation to and from XML. Every dimension is stored in a
' unit-aware field and read or written through a property that takes the wanted unit. Changes
' beyond a small tolerance raise PropertyChanged and clear the name from the inherited
' missing-property list. FillComponentList normalises the edge flags for a geometry case and
' design code by writing the fields directly, so it raises no events. GetXMLValues writes lengths
' in millimetres and angles in degrees, and SetXMLValues reads them back in the same units.
Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports SellaVia.XML
Imports HdbZ.Project

<Serializable>
Public Class Column
    Inherits AMissingPropertyBase
    Implements IModel
    Implements IDataXMLValues
    Implements Contracts.IColumn

    ''' <summary>
    ''' The remaining lengths and both angles keep the default from Create until a setter or
    ''' SetXMLValues assigns them; only a and b get start values in the constructor.
    ''' </summary>
    Private _a As Linear = Linear.Create()
    Private _b As Linear = Linear.Create()
    Private _c As Linear = Linear.Create()
    Private _e As Linear = Linear.Create()
    Private _isEdgeUp As Boolean = False
    Private _isEdgeDown As Boolean = False
    Private _isEdgeLeft As Boolean = False
    Private _isEdgeRight As Boolean = False
    Private _PenetrationDepth As Linear = Linear.Create()
    Private _c_Angle As Degree = Degree.Create()
    Private _e_Angle As Degree = Degree.Create()
    Private m_isAutoInfluence As Boolean = True
    ''' <summary>
    ''' Tolerance for the dimension setters, measured in whatever unit the caller passes: with
    ''' Linear.mm it is 0.0001 mm, with metres it is 0.1 mm.
    ''' </summary>
    Const eps As Double = 0.0001

    Public Sub New()
        ' Start Values
        _a.Value(Linear.cm) = 50
        _b.Value(Linear.cm) = 30
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IModel.PropertyChanged

    ''' <summary>
    ''' The event name is prefixed with the runtime type name, so a change to b on a Column is
    ''' reported as "Column.b".
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal info As String)
        If m_missingProperties.Contains(info) Then m_missingProperties.Remove(info)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType.Name, info)))
    End Sub

    Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub


    Public Sub FillComponentList(ByVal designCode As String, geometryCase As Int32)
        setMargin(geometryCase, designCode)
    End Sub


    ''' <summary>
    ''' Leaves exactly one flag of the pair True and prefers the first. (False, False) becomes
    ''' (True, False), and (True, True) becomes (True, False). (False, True) falls into the Else
    ''' branch and sets edge1 to False, which it already is, so it stays unchanged.
    ''' </summary>
    Private Sub setMarginValue(ByRef edge1 As Boolean, ByRef edge2 As Boolean)
        If Not edge1 And Not edge2 Then
            edge1 = True
        Else
            If edge1 Then edge2 = False Else edge1 = False
        End If
    End Sub

    ''' <summary>
    ''' Geometry cases outside 1 to 10 leave all four flags untouched.
    ''' </summary>
    Private Sub setMargin(geometryCase As Int32, designCode As String)
        Select Case geometryCase
            Case 1 'Single
                _isEdgeDown = False
                _isEdgeLeft = False
                _isEdgeRight = False
                _isEdgeUp = False
            Case 2 'Line Across, Variante Extended in the Future        
                setMarginValue(_isEdgeUp, _isEdgeDown)
                _isEdgeLeft = False
                _isEdgeRight = False
            Case 3 'LINE VERTICAL   
                setMarginValue(_isEdgeLeft, _isEdgeRight)
                _isEdgeDown = False
                _isEdgeUp = False
            Case 4 'LINE CROSSED
                setMarginValue(_isEdgeUp, _isEdgeDown)
                setMarginValue(_isEdgeLeft, _isEdgeRight)

            Case 5 'STRIP FTG  
                _isEdgeDown = False
                _isEdgeLeft = False
                _isEdgeRight = False
                _isEdgeUp = False

            Case 6 'GRID FTG  
                ' For the listed design codes, any left or right edge is dropped and exactly one
                ' of up or down is kept. For example, Up=False, Down=False, Left=True becomes
                ' Up=True with the rest False.
                Select Case designCode
                    Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "SIA 262:2013", "SIA 262:2013 03", "SIA 262", "SIA 262 03", "ETAFR",
                         "ETAIT", "ETANL", "ETAPL", "ETAES"
                        If IsEdgeLeft OrElse IsEdgeRight Then
                            _isEdgeLeft = False
                            _isEdgeRight = False
                        End If
                        setMarginValue(_isEdgeUp, _isEdgeDown)
                    Case Else

                        ' For other codes the flags must name exactly one edge. Zero or several
                        ' True flags reset to Up only, so Up plus Left (a count of 2) becomes Up
                        ' alone. A single True flag such as Right alone is kept.
                        If Convert.ToInt32(_isEdgeDown) + Convert.ToInt32(_isEdgeLeft) + Convert.ToInt32(_isEdgeRight) + Convert.ToInt32(_isEdgeUp) <> 1 Then


                            _isEdgeDown = False
                            _isEdgeLeft = False
                            _isEdgeRight = False
                            _isEdgeUp = True
                        End If
                End Select

            Case 7 'PIER FTG  
                setMarginValue(_isEdgeUp, _isEdgeDown)
                setMarginValue(_isEdgeLeft, _isEdgeRight)


            Case 8 '3T FOOTING  
                setMarginValue(_isEdgeUp, _isEdgeDown)
                setMarginValue(_isEdgeLeft, _isEdgeRight)
            Case 9 '4T FOOTING  
                ' Same rules as the grid footing case above: listed codes keep one of up or down,
                ' and other codes keep exactly one edge, defaulting to Up.
                Select Case designCode
                    Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "SIA 262:2013", "SIA 262:2013 03", "SIA 262", "SIA 262 03", "ETAFR",
                         "ETAIT", "ETANL", "ETAPL", "ETAES"
                        If IsEdgeLeft OrElse IsEdgeRight Then
                            _isEdgeLeft = False
                            _isEdgeRight = False
                        End If
                        setMarginValue(_isEdgeUp, _isEdgeDown)
                    Case Else

                        If Convert.ToInt32(_isEdgeDown) + Convert.ToInt32(_isEdgeLeft) + Convert.ToInt32(_isEdgeRight) + Convert.ToInt32(_isEdgeUp) <> 1 Then


                            _isEdgeDown = False
                            _isEdgeLeft = False
                            _isEdgeRight = False
                            _isEdgeUp = True
                        End If
                End Select

            Case 10 'SHERE FTG  
                _isEdgeDown = False
                _isEdgeLeft = False
                _isEdgeRight = False
                _isEdgeUp = False
        End Select
    End Sub

    ''' <summary>
    ''' As the default property, b can also be read as column(unit). A set that differs from the
    ''' stored value by no more than eps in that unit is ignored and raises no event.
    ''' </summary>
    Default Public Property b(ByVal unit As MeasurementUnit(Of Linear)) As Double

        Get
            Return _b.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _b.Value(unit).EqualsEx(value, eps) Then
                _b.Value(unit) = value
                OnPropertyChanged("b")
            End If
        End Set

    End Property

    Public Property a(ByVal unit As MeasurementUnit(Of Linear)) As Double

        Get
            Return _a.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _a.Value(unit).EqualsEx(value, eps) Then
                _a.Value(unit) = value
                OnPropertyChanged("a")
            End If
        End Set

    End Property

    Public Property c(ByVal unit As MeasurementUnit(Of Linear)) As Double

        Get
            Return _c.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _c.Value(unit).EqualsEx(value, eps) Then
                _c.Value(unit) = value
                OnPropertyChanged("c")
            End If
        End Set

    End Property

    Public Property c_Angle(ByVal unit As MeasurementUnit(Of Degree)) As Double

        Get
            Return _c_Angle.Value(unit)
        End Get

        Set(ByVal value As Double)
            ' Angles use the same eps, so in degrees any change of 0.0001 or less is ignored.
            If Not _c_Angle.Value(unit).EqualsEx(value, eps) Then
                _c_Angle.Value(unit) = value
                OnPropertyChanged("c_Angle")
            End If
        End Set

    End Property

    Public Property e(ByVal unit As MeasurementUnit(Of Linear)) As Double

        Get
            Return _e.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _e.Value(unit).EqualsEx(value, eps) Then
                _e.Value(unit) = value
                OnPropertyChanged("e")
            End If
        End Set

    End Property


    Public Property e_Angle(ByVal unit As MeasurementUnit(Of Degree)) As Double

        Get
            Return _e_Angle.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _e_Angle.Value(unit).EqualsEx(value, eps) Then
                _e_Angle.Value(unit) = value
                OnPropertyChanged("e_Angle")
            End If
        End Set

    End Property

    Public Property PenetrationDepth(ByVal unit As MeasurementUnit(Of Linear)) As Double

        Get
            Return _PenetrationDepth.Value(unit)
        End Get

        Set(ByVal value As Double)
            If Not _PenetrationDepth.Value(unit).EqualsEx(value, eps) Then
                _PenetrationDepth.Value(unit) = value
                OnPropertyChanged("PenetrationDepth")
            End If
        End Set

    End Property

    ''' <summary>
    ''' The edge setters raise PropertyChanged only when a flag turns True. Clearing a flag changes
    ''' the field silently and leaves its name in the missing-property list.
    ''' </summary>
    Public Property IsEdgeUp() As Boolean
        Get
            Return _isEdgeUp
        End Get
        Set(ByVal value As Boolean)
            If _isEdgeUp <> value Then
                _isEdgeUp = value
                If value Then OnPropertyChanged("IsEdgeUp")
            End If
        End Set
    End Property

    Public Property IsEdgeDown As Boolean
        Get
            Return _isEdgeDown
        End Get
        Set(ByVal value As Boolean)
            If _isEdgeDown <> value Then
                _isEdgeDown = value
                If value Then OnPropertyChanged("IsEdgeDown")
            End If
        End Set
    End Property

    Public Property IsEdgeLeft As Boolean
        Get
            Return _isEdgeLeft
        End Get
        Set(ByVal value As Boolean)
            If _isEdgeLeft <> value Then
                _isEdgeLeft = value
                If value Then OnPropertyChanged("IsEdgeLeft")
            End If
        End Set
    End Property

    Public Property IsEdgeRight As Boolean
        Get
            Return _isEdgeRight
        End Get
        Set(ByVal value As Boolean)
            If _isEdgeRight <> value Then
                _isEdgeRight = value
                If value Then OnPropertyChanged("IsEdgeRight")
            End If
        End Set
    End Property


    Public Property IsAutoInfluence As Boolean Implements Contracts.IColumn.IsAutoInfluence
        <DebuggerStepThrough>
        Get
            Return m_isAutoInfluence
        End Get
        Set(ByVal value As Boolean)
            ' The current value is read through the getter; an assignment equal to it raises
            ' nothing.
            If value <> IsAutoInfluence Then
                m_isAutoInfluence = value
                OnPropertyChanged("IsAutoInfluence")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The names written here are the ones SetXMLValues looks up, so renaming a key on one side
    ''' breaks round-tripping.
    ''' </summary>
    Public Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        Dim temp = String.Empty
        temp &= ValueString("a", _a.Value(Linear.mm).ToString)
        temp &= ValueString("b", _b.Value(Linear.mm).ToString)
        temp &= ValueString("c", _c.Value(Linear.mm).ToString)
        temp &= ValueString("c_Angle", _c_Angle.Value(Degree.DEG).ToString)

        temp &= ValueString("e", _e.Value(Linear.mm).ToString)
        temp &= ValueString("e_Angle", _e_Angle.Value(Degree.DEG).ToString)

        ' Only PenetrationDepth is rounded, to at most one decimal: 12.34 mm is written as "12.3"
        ' and 12.0 mm as "12".
        temp &= ValueString("PenetrationDepth", _PenetrationDepth.Value(Linear.mm).ToString("0.#"))

        temp &= ValueString("isEdO", _isEdgeUp.ToString)
        temp &= ValueString("isEdU", _isEdgeDown.ToString)
        temp &= ValueString("isEdL", _isEdgeLeft.ToString)
        temp &= ValueString("isEdR", _isEdgeRight.ToString)

        temp &= ValueString("IsAutoInfluence", IsAutoInfluence.ToString)
        Return temp.ToString
    End Function

    ''' <summary>
    ''' A Nothing node leaves the object unchanged.
    ''' </summary>
    Public Sub SetXMLValues(ByVal xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues

        If xmlNode IsNot Nothing Then

            ' Check if changes were made
            Dim ch As Boolean = False

            ' These assignments bypass the property setters, so loading raises no PropertyChanged
            ' for dimensions or edge flags. The current value is passed as the fallback, so a
            ' dimension absent from the XML keeps its value.
            _a.Value(Linear.mm) = Me.GetXMLAttribut(xmlNode, "a", _a.Value(Linear.mm), ch)
            _b.Value(Linear.mm) = Me.GetXMLAttribut(xmlNode, "b", _b.Value(Linear.mm), ch)
            _c.Value(Linear.mm) = Me.GetXMLAttribut(xmlNode, "c", _c.Value(Linear.mm), ch)
            _c_Angle.Value(Degree.DEG) = Me.GetXMLAttribut(xmlNode, "c_Angle", _c_Angle.Value(Degree.DEG), ch)

            _e.Value(Linear.mm) = Me.GetXMLAttribut(xmlNode, "e", _e.Value(Linear.mm), ch)
            _e_Angle.Value(Degree.DEG) = Me.GetXMLAttribut(xmlNode, "e_Angle", _e_Angle.Value(Degree.DEG), ch)


            ' Unlike the other dimensions, PenetrationDepth falls back to 0.0 rather than to its
            ' current value when the attribute is absent.
            _PenetrationDepth.Value(Linear.mm) = Me.GetXMLAttribut(xmlNode, "PenetrationDepth", 0.0, ch)


            ' Each flag whose child node is absent falls back to False. After loading, the flags
            ' may not satisfy the setMargin rules until FillComponentList is called again.
            _isEdgeLeft = GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("isEdL"), "value", False)
            _isEdgeUp = GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("isEdO"), "value", False)
            _isEdgeRight = GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("isEdR"), "value", False)
            _isEdgeDown = GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("isEdU"), "value", False)
            ' IsAutoInfluence is assigned through its property, so a changed value raises
            ' PropertyChanged and clears its missing-property entry.
            Dim n = xmlNode.SelectSingleNode("IsAutoInfluence")
            If n IsNot Nothing Then
                IsAutoInfluence = GetAttributes(Of Boolean)(n, "value", IsAutoInfluence)
            Else
                ' A node without IsAutoInfluence turns the switch off, whereas a newly constructed
                ' Column starts with it on.
                IsAutoInfluence = False
            End If

        End If
    End Sub
End Class
