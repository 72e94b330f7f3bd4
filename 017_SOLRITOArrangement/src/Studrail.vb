Imports System.Text.RegularExpressions
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Math

''' <summary>
''' A stud rail: its elements one after another along Direction, the first DistanceToInsertPoint
''' from InsertPoint. Create builds them from the element names of the calculation results,
''' e.g. "HDB-10/125-2/230" or "2 x HDB-10/125-3/345" (diameter / height - anchors / length) or
''' "HDB-S-10/125-3/450 (75/150/150/75)": the anchors lie a spacing apart with half a spacing at
''' each end of the element. A name without that pattern ("--", "") adds no element.
''' </summary>
<Serializable()>
Public Class Studrail
    Inherits StudrailPosition
    Implements IStudRail

    ''' <summary>
    ''' Groups: 1 is the optional leading count before "x", 2 the diameter, 3 the height, 4 the
    ''' anchor count and 5 the length, the only group that may have a decimal part. The lazy ".*?"
    ''' skips any prefix such as "HDB-" or "HDB-S-" up to the first digits that complete the
    ''' pattern. The "^" with no "$" lets trailing text like "(75/150/150/75)" pass unread. Example:
    ''' "2 x HDB-10/125-3/345" gives 2, 10, 125, 3 and 345.
    ''' </summary>
    Private Shared ReadOnly ElementPattern As New Regex("^(?:(\d+)\s*x\s*)?.*?(\d+)[/-](\d+)-(\d+)/(\d+(?:\.\d+)?)")

    ''' <summary>
    ''' Kept in the order the elements were added, but each element's own DistanceToInsertPoint, not
    ''' its index, places it on the rail.
    ''' </summary>
    Private _Elements As New List(Of IStudRailElement)
    ''' <summary>
    ''' Where the first element starts, measured from the insert point along Direction; Create sets
    ''' it from its offset and SetXMLValues reads it from XML.
    ''' </summary>
    Private _DistanceToInsertPoint As Double = 0
    Private _Marking As String = String.Empty
    Private _RailType As StudRailType = StudRailType.DefaultRail
    Private _IsLoadBearing As Boolean = True

    Public ReadOnly Property Elements As List(Of IStudRailElement) Implements IStudRail.Elements
        Get
            Return _Elements
        End Get
    End Property

    ''' <summary>From the start of the first element to the end of the last.</summary>
    Public ReadOnly Property Length As Double Implements IStudRail.Length
        Get
            If _Elements.Count = 0 Then Return 0
            ' The end of the farthest element minus the rail's own start. Example: offset 50 with
            ' elements of 230 and 345 placed at 50 and 280 ends at 625, so the length is 575.
            ' Taking the maximum rather than the last element makes the list order irrelevant
            ' here.
            Return _Elements.Max(Function(n) n.DistanceToInsertPoint + n.Length) - _DistanceToInsertPoint
        End Get
    End Property

    Public Property Marking As String Implements IStudRail.Marking
        Get
            Return _Marking
        End Get
        Set(value As String)
            _Marking = value
        End Set
    End Property

    Public ReadOnly Property DistanceToInsertPoint As Double Implements IStudRail.DistanceToInsertPoint
        Get
            Return _DistanceToInsertPoint
        End Get
    End Property

    Public ReadOnly Property RailType As StudRailType Implements IStudRail.RailType
        Get
            Return _RailType
        End Get
    End Property

    Public Property IsLoadBearing As Boolean Implements IStudRail.IsLoadBearing
        Get
            Return _IsLoadBearing
        End Get
        Set(value As Boolean)
            _IsLoadBearing = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the rail at (x, y) pointing along +x from the element names of the results (HDB:
    ''' inside, outside and between; HDB-S: the elements on the rail); offset is the distance of
    ''' the first element from the insert point.
    ''' </summary>
    Public Sub Create(x As Double, y As Double, results As ICalculationResults, Optional offset As Double = 0)
        ' Create replaces the whole rail, so calling it again does not append. A results object of
        ' neither HDB type leaves the rail empty but still placed at (x, y).
        _Elements.Clear()
        m_InsertPoint = New Vector2D(x, y)
        ' Create always starts along +x; MoveDrive turns the rail afterwards.
        m_Direction = New Vector2D(1, 0)
        _DistanceToInsertPoint = offset

        Dim type As EnumDictionary.HDBArt
        ' The return value is ignored, so a StudrailType string that names no HDBArt member leaves
        ' type at the enum's default value, and the elements are built with that.
        [Enum].TryParse(results.StudrailType, type)

        Dim names As New List(Of String)
        If TypeOf results Is ICalculationResultsHDB Then
            With DirectCast(results, ICalculationResultsHDB)
                ' This fixed order, inside, outside, between, is the order in which the elements
                ' are laid end to end from the offset.
                names.AddRange({ .StudrailTypeInside, .StudrailTypeOutside, .StudrailTypeBetween})
            End With
        ElseIf TypeOf results Is ICalculationResultsHDBSValues Then
            names.AddRange(DirectCast(results, ICalculationResultsHDBSValues).ElementsOnRail)
        End If

        ' Running start of the next element; each added element pushes it on by its own length, so
        ' the elements follow each other without gaps.
        Dim distance As Double = offset
        For Each name As String In names
            ' Nothing becomes an empty string, so it fails the match like "--" and is skipped
            ' instead of throwing.
            Dim match As Match = ElementPattern.Match(If(name, String.Empty))
            If Not match.Success Then Continue For
            ' Without an "n x" prefix the name stands for one element; with "2 x" the same element
            ' is added twice, one after the other.
            Dim count As Integer = If(match.Groups(1).Success, Integer.Parse(match.Groups(1).Value), 1)
            For i As Integer = 1 To count
                ' The marking is the name from the diameter on, trimmed, so "HDB-10/125-2/230" is
                ' stored as "10/125-2/230" and any bracketed spacing text stays in it. The length
                ' is parsed with the invariant culture, so its decimal separator is always ".";
                ' the integer groups hold digits only.
                Dim element As New StudrailElement(name.Substring(match.Groups(2).Index).Trim(), distance,
                    Integer.Parse(match.Groups(2).Value), Integer.Parse(match.Groups(3).Value),
                    Integer.Parse(match.Groups(4).Value), Double.Parse(match.Groups(5).Value, System.Globalization.CultureInfo.InvariantCulture), type)
                _Elements.Add(element)
                ' Example: offset 0 and "2 x HDB-10/125-3/345" place the two elements at 0 and
                ' 345, and distance ends at 690.
                distance += element.Length
            Next
        Next
    End Sub

    ''' <summary>Moves the rail to (x, y) and turns it to angle degrees (0 = +x, counter-clockwise).</summary>
    Public Sub MoveDrive(x As Double, y As Double, angle As Double)
        ' Only the insert point moves; the element distances are relative to it and stay
        ' unchanged.
        MoveTo(x, y)
        m_Direction = New Vector2D(1, 0)
        ' The direction is rebuilt as a unit vector turned from +x, so the angle is absolute, not
        ' added to the previous direction. Example: angle 90 points along +y.
        m_Direction.Rotate(angle)
    End Sub

    Public Sub MoveTo(x As Double, y As Double) Implements IStudRail.MoveTo
        ' The direction is kept, unlike in MoveDrive.
        m_InsertPoint = New Vector2D(x, y)
    End Sub

    ''' <summary>A copy with its own points and elements.</summary>
    Public Function Clone() As IStudRail Implements IStudRail.Clone
        ' MemberwiseClone copies the value fields and the marking string. The vectors and the
        ' element list are then replaced, so moving the copy or changing its list does not change
        ' this rail.
        Dim copy As Studrail = DirectCast(MemberwiseClone(), Studrail)
        copy.m_InsertPoint = New Vector2D(m_InsertPoint)
        copy.m_Direction = If(m_Direction Is Nothing, Nothing, New Vector2D(m_Direction))
        ' Each element is cloned as well; see StudrailElement.Clone for how deep that copy goes.
        copy._Elements = _Elements.Select(Function(n) CType(DirectCast(n, StudrailElement).Clone(), IStudRailElement)).ToList()
        Return copy
    End Function

    Public Function GetXMLValues() As String Implements SellaVia.Data.IDataXMLValues.GetXMLValues
        Dim resultXML As String = String.Empty
        resultXML += XML.ValueString("InsertPointX", m_InsertPoint.X.ToString)
        resultXML += XML.ValueString("InsertPointY", m_InsertPoint.Y.ToString)
        ' Only the direction's angle is written, not its length. SetXMLValues rebuilds the
        ' direction through MoveDrive as a unit vector, so a rail read back always has a direction
        ' of length 1.
        resultXML += XML.ValueString("Angle", m_Direction.Angle.ToString)
        resultXML += XML.ValueString("DistanceToInsertPoint", _DistanceToInsertPoint.ToString)
        resultXML += XML.ValueString("Marking", _Marking)
        resultXML += XML.ValueString("RailType", CInt(_RailType).ToString)
        resultXML += XML.ValueString("IsLoadBearing", _IsLoadBearing.ToString)
        For Each element As IStudRailElement In _Elements
            ' Each element goes in its own Element tag, the child name that SetXMLValues selects.
            resultXML += "<Element>" & element.GetXMLValues() & "</Element>"
        Next
        Return resultXML
    End Function

    Public Sub SetXMLValues(xmlNode As XmlNode) Implements SellaVia.Data.IDataXMLValues.SetXMLValues
        If xmlNode Is Nothing Then Return
        ' A missing node reads as 0, so a rail with no stored position lies at the origin,
        ' pointing along +x.
        MoveDrive(XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("InsertPointX"), "value", 0),
                  XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("InsertPointY"), "value", 0),
                  XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("Angle"), "value", 0))
        ' Read after MoveDrive, which does not touch it. The elements take their distances from
        ' their own nodes, not from this value.
        _DistanceToInsertPoint = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("DistanceToInsertPoint"), "value", 0)
        _Marking = XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("Marking"), "value", String.Empty)
        _RailType = CType(XML.GetAttributes(Of Integer)(xmlNode.SelectSingleNode("RailType"), "value", 0), StudRailType)
        ' Defaults to True when the node is absent, the same as a new rail.
        _IsLoadBearing = XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsLoadBearing"), "value", True)
        ' Elements are replaced, not merged, so only the elements in the XML remain afterwards.
        _Elements.Clear()
        For Each elementNode As XmlNode In xmlNode.SelectNodes("Element")
            Dim element As New StudrailElement()
            element.SetXMLValues(elementNode)
            _Elements.Add(element)
        Next
    End Sub

End Class

''' <summary>One element of a stud rail: its anchors, each Distance after the one before.</summary>
<Serializable()>
Public Class StudrailElement
    Implements IStudRailElement

    Private _Anchors As New List(Of IAnchor)
    Private _DistanceToInsertPoint As Double
    Private _Length As Double
    ''' <summary>
    ''' Strip width and thickness are set only by SetXMLValues; an element built from a name keeps
    ''' them at 0.
    ''' </summary>
    Private _StripWidth As Double
    Private _StripThickness As Double
    Private _Marking As String = String.Empty

    ''' <summary>
    ''' Used when reading from XML; SetXMLValues fills the fields after construction.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>count anchors over length: spacing length / count, half a spacing at each end.</summary>
    Friend Sub New(marking As String, distanceToInsertPoint As Double, da As Integer, ha As Integer, count As Integer, length As Double, type As EnumDictionary.HDBArt)
        _Marking = marking
        _DistanceToInsertPoint = distanceToInsertPoint
        _Length = length
        ' Example: length 230 with 2 anchors gives a spacing of 115, so the anchors lie at 57.5
        ' and 172.5 from the element start, leaving 57.5 to its end.
        Dim spacing As Double = length / count
        For i As Integer = 0 To count - 1
            ' Only the first anchor gets half a spacing. The closing half spacing is the gap left
            ' between the last anchor and the element end and is stored in no anchor.
            _Anchors.Add(New Anchor(da, ha, If(i = 0, spacing / 2, spacing), type))
        Next
    End Sub

    Public ReadOnly Property Anchors As List(Of IAnchor) Implements IStudRailElement.Anchors
        Get
            Return _Anchors
        End Get
    End Property

    ''' <summary>
    ''' Studrail.Length adds this to Length, so changing it moves the rail's end when this is the
    ''' farthest element.
    ''' </summary>
    Public Property DistanceToInsertPoint As Double Implements IStudRailElement.DistanceToInsertPoint
        Get
            Return _DistanceToInsertPoint
        End Get
        Set(value As Double)
            _DistanceToInsertPoint = value
        End Set
    End Property

    Public ReadOnly Property Length As Double Implements IStudRailElement.Length
        Get
            Return _Length
        End Get
    End Property

    Public ReadOnly Property StripWidth As Double Implements IStudRailElement.StripWidth
        Get
            Return _StripWidth
        End Get
    End Property

    Public ReadOnly Property StripThickness As Double Implements IStudRailElement.StripThickness
        Get
            Return _StripThickness
        End Get
    End Property

    Public Property Marking As String Implements IStudRailElement.Marking
        Get
            Return _Marking
        End Get
        Set(value As String)
            _Marking = value
        End Set
    End Property

    Friend Function Clone() As StudrailElement
        Dim copy As StudrailElement = DirectCast(MemberwiseClone(), StudrailElement)
        ' This is a new list holding the same anchor objects. Adding or removing anchors on the
        ' copy leaves the original alone, but a change made to an anchor itself shows in both.
        copy._Anchors = New List(Of IAnchor)(_Anchors)
        Return copy
    End Function

    Public Function GetXMLValues() As String Implements SellaVia.Data.IDataXMLValues.GetXMLValues
        Dim resultXML As String = String.Empty
        resultXML += XML.ValueString("Marking", _Marking)
        resultXML += XML.ValueString("DistanceToInsertPoint", _DistanceToInsertPoint.ToString)
        resultXML += XML.ValueString("Length", _Length.ToString)
        resultXML += XML.ValueString("StripWidth", _StripWidth.ToString)
        resultXML += XML.ValueString("StripThickness", _StripThickness.ToString)
        For Each anchor As IAnchor In _Anchors
            ' Each anchor is written in its own Anchor tag, in list order. SetXMLValues reads them
            ' back in document order, and that order matters because each anchor's distance counts
            ' from the one before.
            resultXML += "<Anchor>" & anchor.GetXMLValues() & "</Anchor>"
        Next
        Return resultXML
    End Function

    Public Sub SetXMLValues(xmlNode As XmlNode) Implements SellaVia.Data.IDataXMLValues.SetXMLValues
        If xmlNode Is Nothing Then Return
        _Marking = XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("Marking"), "value", String.Empty)
        _DistanceToInsertPoint = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("DistanceToInsertPoint"), "value", 0)
        _Length = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("Length"), "value", 0)
        _StripWidth = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("StripWidth"), "value", 0)
        _StripThickness = XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("StripThickness"), "value", 0)
        ' The anchors are replaced, not merged, just as Studrail.SetXMLValues replaces its
        ' elements.
        _Anchors.Clear()
        For Each anchorNode As XmlNode In xmlNode.SelectNodes("Anchor")
            Dim anchor As New Anchor()
            anchor.SetXMLValues(anchorNode)
            _Anchors.Add(anchor)
        Next
    End Sub

End Class
