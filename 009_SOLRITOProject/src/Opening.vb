Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports SellaVia.Measurement

''' <summary>
''' An opening in the slab near the column: centre (xs, ys) from the column's centre and size
''' (dx, dy). Changes are raised as "Opening.Name".
''' </summary>
<Serializable>
Public Class Opening
    Inherits PositionPart

    ''' <summary>
    ''' A new opening starts with its centre 500 mm from the column centre along x and a size of 200
    ''' by 200 mm. The ys field starts as a plain new Linear instead of a Create call, so it holds
    ''' whatever a fresh Linear holds. All four fields are read-only references: the Linear objects
    ''' are never replaced, only their values change.
    ''' </summary>
    Private ReadOnly m_xs As Linear = Linear.Create(500, Linear.mm)
    Private ReadOnly m_ys As New Linear
    Private ReadOnly m_dx As Linear = Linear.Create(200, Linear.mm)
    Private ReadOnly m_dy As Linear = Linear.Create(200, Linear.mm)

    ''' <summary>
    ''' The part name "Opening" passed to the base is shared by every opening, so the name of a
    ''' change does not tell two openings apart; only the sender does.
    ''' </summary>
    Public Sub New()
        MyBase.New("Opening")
    End Sub

    ''' <summary>
    ''' Each length is kept once as a Linear and converted on every read into the unit the caller
    ''' asks for. For a new opening, xs(Linear.mm) gives 500. The setter goes through SetValue with
    ''' the short name "xs", and that name is the one the change is raised under.
    ''' </summary>
    Public Property xs(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_xs.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_xs, unit, value, "xs")
        End Set
    End Property

    Public Property ys(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_ys.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_ys, unit, value, "ys")
        End Set
    End Property

    Public Property dx(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_dx.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_dx, unit, value, "dx")
        End Set
    End Property

    Public Property dy(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return m_dy.Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_dy, unit, value, "dy")
        End Set
    End Property

    ''' <summary>
    ''' Every length is written in mm, whatever unit the view shows, so a saved file always means
    ''' the same sizes. The result is a bare fragment with no enclosing element; OpeningList wraps
    ''' it in Opening tags.
    ''' </summary>
    Public Overrides Function GetXMLValues() As String
        Return ValueString("xs", m_xs.Value(Linear.mm)) & ValueString("ys", m_ys.Value(Linear.mm)) &
               ValueString("dx", m_dx.Value(Linear.mm)) & ValueString("dy", m_dy.Value(Linear.mm))
    End Function

    ''' <summary>
    ''' A Nothing node leaves every value as it is. Each read passes the current mm value as its
    ''' fallback. The values go straight into the fields and not through SetValue, so loading passes
    ''' no change name.
    ''' </summary>
    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_xs.Value(Linear.mm) = ReadValue(xmlNode, "xs", m_xs.Value(Linear.mm))
        m_ys.Value(Linear.mm) = ReadValue(xmlNode, "ys", m_ys.Value(Linear.mm))
        m_dx.Value(Linear.mm) = ReadValue(xmlNode, "dx", m_dx.Value(Linear.mm))
        m_dy.Value(Linear.mm) = ReadValue(xmlNode, "dy", m_dy.Value(Linear.mm))
    End Sub

End Class

''' <summary>
''' The openings of a position. Adding, inserting, removing and clearing raise
''' "OpeningList.Add" and so on; a change of an opening is passed on as it is.
''' </summary>
<Serializable>
Public Class OpeningList
    Inherits Collection(Of Opening)
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Handlers are not serialized with the list. After deserialization no listener is subscribed
    ''' until handlers are added again.
    ''' </summary>
    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Count already includes the new item after the base insert. So index = Count - 1 means the
    ''' item was appended: with 2 openings, Add gives index 2 and Count 3, which raises "Add", while
    ''' an insert at index 0 raises "Insert". The handler is hooked so that changes of the opening
    ''' reach this list's listeners.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As Opening)
        MyBase.InsertItem(index, item)
        AddHandler item.PropertyChanged, AddressOf OnOpeningChanged
        Raise(If(index = Count - 1, "Add", "Insert"))
    End Sub

    ''' <summary>
    ''' The old opening is unhooked before it is replaced, because afterwards Me(index) is the new
    ''' one and the old one could no longer be reached. A replacement is raised as "Insert".
    ''' </summary>
    Protected Overrides Sub SetItem(index As Integer, item As Opening)
        RemoveHandler Me(index).PropertyChanged, AddressOf OnOpeningChanged
        MyBase.SetItem(index, item)
        AddHandler item.PropertyChanged, AddressOf OnOpeningChanged
        Raise("Insert")
    End Sub

    ''' <summary>
    ''' The handler has to come off before the base removal, because Me(index) no longer points to
    ''' the removed opening afterwards.
    ''' </summary>
    Protected Overrides Sub RemoveItem(index As Integer)
        RemoveHandler Me(index).PropertyChanged, AddressOf OnOpeningChanged
        MyBase.RemoveItem(index)
        Raise("RemoveAt")
    End Sub

    ''' <summary>
    ''' Every opening is unhooked first, and then a single "Clear" is raised instead of one
    ''' "RemoveAt" per item.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        For Each item As Opening In Me
            RemoveHandler item.PropertyChanged, AddressOf OnOpeningChanged
        Next
        MyBase.ClearItems()
        Raise("Clear")
    End Sub

    ''' <summary>
    ''' An empty list gives "&lt;OpeningList&gt;&lt;/OpeningList&gt;", which SetXMLValues reads back
    ''' as no openings.
    ''' </summary>
    Public Function GetXMLValues() As String
        Dim sb As New StringBuilder("<OpeningList>")
        For Each item As Opening In Me
            sb.Append("<Opening>").Append(item.GetXMLValues()).Append("</Opening>")
        Next
        Return sb.Append("</OpeningList>").ToString()
    End Function

    ''' <summary>Reads the openings from the OpeningList child of the node.</summary>
    Public Sub SetXMLValues(xmlNode As XmlNode)
        ' The list is cleared before the node is checked. A Nothing node, or one with no
        ' OpeningList child, therefore leaves an empty list and not the old openings.
        Clear()
        Dim listNode As XmlNode = xmlNode?.SelectSingleNode("OpeningList")
        If listNode Is Nothing Then Return
        For Each node As XmlNode In listNode.SelectNodes("Opening")
            ' The values are filled in before Add hooks the opening. Loading therefore raises one
            ' "OpeningList.Add" per opening and no change from the opening itself.
            Dim item As New Opening
            item.SetXMLValues(node)
            Add(item)
        Next
    End Sub

    ''' <summary>
    ''' The original sender and arguments are passed on unchanged, so a listener of the list gets
    ''' the opening as sender together with its own change name.
    ''' </summary>
    Private Sub OnOpeningChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    ''' <summary>
    ''' The list itself is the sender, which tells these notices apart from the forwarded changes of
    ''' an opening.
    ''' </summary>
    Private Sub Raise(action As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("OpeningList." & action))
    End Sub

End Class
