' Keeps an ordered, serializable list of stud rails. It counts the rails by type and counts the
' intermediate areas between neighbouring rails. That count is computed lazily: each structural
' change resets a cached value to -1, and the next read merges the rails with breakpoint positions
' from an application service, sorts them by polar angle through StudrailPosition.CompareTo and
' counts qualifying neighbour pairs. Clone copies the list by a binary serialization round trip
' through GetObjectData and the serialization constructor, then reattaches the service container,
' which is not serialized. StudrailPosition supplies the angular ordering, and StudrailPositions
' is a named holder for a list of positions.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SellaVia.Math
Imports SellaVia.Data
Imports ASFrame.Extensions
Imports System.Runtime.Serialization


#Region "region StudrailList"
''' <summary>
''' Wraps a List(Of IStudRail) behind IRailList; ISerializable is implemented by hand so the cached
''' count and the breakpoint positions travel with the rails while the service container stays out
''' of the stream.
''' </summary>
<Serializable()>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class StudrailList
	Implements IRailList
	Implements ISerializable				 ' see function GetObjectData
	Implements INotifyPropertyChanged


	Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Backing store for every IList member; Sort and SetIntermediateElementsCount reorder it in
	''' place.
	''' </summary>
	Private _RailList As New List(Of IStudRail)

	Private _Placing As ElementPlacing = ElementPlacing.BoltDistance

	''' <summary>
	''' -1 means the count has not been computed yet. IntermediateAreaCount computes it on first
	''' read and adding, inserting, removing or clearing rails resets it.
	''' </summary>
	Private _IntermediateElementsCount As Integer = -1

	''' <summary>
	''' Merged into the angular sort. Each recount refreshes it from the position service when one
	''' is available; otherwise the previous value, possibly a deserialized one, is reused.
	''' </summary>
	Private _ListOfBreakpointPosition As List(Of IBreakpointPosition)		' liste mit Aussparungen und Endpositionen

	''' <summary>
	''' GetObjectData does not write this, so it is Nothing in an instance built by the
	''' serialization constructor until Clone assigns it; while it is Nothing, a recount uses only
	''' the stored breakpoint list.
	''' </summary>
	Private m_serviceContainer As IApplicationService

	Public Sub New(serviceContainer As IApplicationService)
		Me.m_serviceContainer = serviceContainer
	End Sub

	''' <summary>
	''' Reads back the four values GetObjectData wrote under the same keys; _Placing is read as
	''' Integer and cast to the enum, and m_serviceContainer stays Nothing.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		Me._Placing = DirectCast(info.GetValue("_Placing", GetType(Integer)), ElementPlacing)

		Me._RailList = DirectCast(info.GetValue("_RailList", GetType(List(Of IStudRail))), List(Of IStudRail))
		Me._IntermediateElementsCount = DirectCast(info.GetValue("_IntermediateElementsCount", GetType(Integer)), Integer)
		Me._ListOfBreakpointPosition = DirectCast(info.GetValue("_ListOfBreakpointPosition", GetType(List(Of IBreakpointPosition))), List(Of IBreakpointPosition))

	End Sub

#Region "region IRailList Members"
	Public ReadOnly Property Count As Integer Implements ICollection(Of IStudRail).Count
		Get
			Return _RailList.Count
		End Get
	End Property

	Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of IStudRail).IsReadOnly
		Get
			Return False
		End Get
	End Property

	Default Public Property Item(index As Integer) As IStudRail Implements IList(Of IStudrail).Item
		Get
			Return _RailList(index)
		End Get
		Set(value As IStudRail)
			_RailList(index) = value
			firePropertyChanged("Item")
		End Set
	End Property

	Public Property Placing() As ElementPlacing Implements IRailList.Placing
		Get
			Return _Placing
		End Get
		Set(value As ElementPlacing)
			_Placing = value
		End Set
	End Property

	''' <summary>
	''' Recomputes only while the cache is negative, so a read right after a change may also reorder
	''' the rail list, because the recount sorts it.
	''' </summary>
	Public ReadOnly Property IntermediateAreaCount As Integer Implements IRailList.IntermediateAreaCount
		Get
			If _IntermediateElementsCount < 0 Then
				SetIntermediateElementsCount()
			End If
			Return _IntermediateElementsCount
		End Get
	End Property

	''' <summary>
	''' Walks the whole list on every read, as DefaultRailCount and IntermediateRailCount do for
	''' their own RailType.
	''' </summary>
	Public ReadOnly Property ConstructiveRailCount As Integer Implements IRailList.ConstructiveRailCount
		Get
			Dim cnt As Integer = 0
			For i As Integer = 0 To _RailList.Count - 1
				If _RailList(i).RailType = StudRailType.ConstructiveRail Then
					cnt += 1
				End If
			Next
			Return cnt
		End Get
	End Property

	Public ReadOnly Property DefaultRailCount As Integer Implements IRailList.DefaultRailCount
		Get
			Dim cnt As Integer = 0
			For i As Integer = 0 To _RailList.Count - 1
				If _RailList(i).RailType = StudRailType.DefaultRail Then
					cnt += 1
				End If
			Next
			Return cnt
		End Get
	End Property

	Public ReadOnly Property IntermediateRailCount As Integer Implements IRailList.IntermediateRailCount
		Get
			Dim cnt As Integer = 0
			For i As Integer = 0 To _RailList.Count - 1
				If _RailList(i).RailType = StudRailType.IntermediateRail Then
					cnt += 1
				End If
			Next
			Return cnt
		End Get
	End Property

#End Region

#Region "region ISerializable Member"
	''' <summary>
	''' Reads IntermediateAreaCount rather than the field, so a pending recount runs before the
	''' value is stored; serializing can therefore query the service and re-sort the rails. SetType
	''' records the runtime type, so deserialization builds that type through its serialization
	''' constructor.
	''' </summary>
	Public Sub GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData

		info.SetType(Me.GetType())

		info.AddValue("_Placing", Placing)

		info.AddValue("_RailList", _RailList)
		info.AddValue("_IntermediateElementsCount", Me.IntermediateAreaCount)

		info.AddValue("_ListOfBreakpointPosition", _ListOfBreakpointPosition)

	End Sub

#End Region

	''' <summary>
	''' Resets the cache before changing the list so the next read of IntermediateAreaCount
	''' recomputes; Remove, Insert, RemoveAt and Clear reset it too. Add, Clear and the Item setter
	''' raise PropertyChanged with the operation name as the argument.
	''' </summary>
	Public Sub Add(ByVal item As IStudRail) Implements System.Collections.Generic.ICollection(Of IStudrail).Add
		_IntermediateElementsCount = -1
		_RailList.Add(item)
		firePropertyChanged("Add")
	End Sub

	Public Sub Clear() Implements System.Collections.Generic.ICollection(Of IStudrail).Clear
		_IntermediateElementsCount = -1
		_RailList.Clear()
		firePropertyChanged("Clear")
	End Sub

	Public Function Contains(item As IStudrail) As Boolean Implements ICollection(Of IStudrail).Contains
		Return _RailList.Contains(item)
	End Function

	Public Sub CopyTo(array() As IStudrail, arrayIndex As Integer) Implements ICollection(Of IStudRail).CopyTo
		_RailList.CopyTo(array, arrayIndex)
	End Sub

	Public Function Remove(ByVal item As IStudRail) As Boolean Implements System.Collections.Generic.ICollection(Of IStudrail).Remove
		_IntermediateElementsCount = -1
		Return _RailList.Remove(item)
	End Function

	Public Function IndexOf(item As IStudrail) As Integer Implements IList(Of IStudrail).IndexOf
		Return _RailList.IndexOf(item)
	End Function

	Public Sub Insert(index As Integer, item As IStudrail) Implements IList(Of IStudrail).Insert
		_IntermediateElementsCount = -1
		_RailList.Insert(index, item)
	End Sub

	Public Sub RemoveAt(index As Integer) Implements IList(Of IStudrail).RemoveAt
		_IntermediateElementsCount = -1
		_RailList.RemoveAt(index)
	End Sub

#Region "region Enumerators"
	Public Function GetEnumerator() As IEnumerator(Of IStudrail) Implements IEnumerable(Of IStudrail).GetEnumerator
		Return _RailList.GetEnumerator()
	End Function

	Public Function GetEnumeratorNonGeneric() As System.Collections.IEnumerator
		Return _RailList.GetEnumerator()
	End Function

	Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return Me.GetEnumeratorNonGeneric()
	End Function
#End Region

	''' <summary>
	''' Creates a Studrail, appends it and then fills it from the XML node, so the rail is already
	''' in the list when SetXMLValues runs; the cast needs Studrail to implement IDataXMLValues.
	''' </summary>
	Public Sub AddFromXML(xmlNode As System.Xml.XmlNode) Implements IRailList.AddFromXML


		Dim studrail As IStudRail = New Studrail
		_IntermediateElementsCount = -1
		_RailList.Add(studrail)
		DirectCast(studrail, IDataXMLValues).SetXMLValues(xmlNode)

	End Sub

	''' <summary>
	''' Builds an independent copy: everything GetObjectData writes, including rails and breakpoint
	''' positions, is recreated from the stream, so every contained object must be serializable.
	''' </summary>
	Public Function Clone() As IRailList Implements IRailList.Clone
		' see: http://www.codeproject.com/Articles/1522/Unsafe-Template-Cloner
		Dim stream As New System.IO.MemoryStream
		Dim binaryFormatter As New BinaryFormatter
		binaryFormatter.Serialize(stream, Me)
		stream.Seek(0, System.IO.SeekOrigin.Begin)
		Dim studraillist As StudrailList = CType(binaryFormatter.Deserialize(stream), StudrailList)
		' wegen dem botschaftsmuster, das benötigt die instance eines serviceProviders
		' dieser wird normalerweise nicht geklont deshalb muss dieses an der ursprungsstelle
		' neu hinzugefügt werden.
		stream.Close()
		' The copy shares the original's service container, which the stream does not carry;
		' without it the copy's recounts could not reload breakpoint positions.
		studraillist.m_serviceContainer = Me.m_serviceContainer

		Return studraillist			   ' Kopierstrassenliste
	End Function

	''' <summary>
	''' Uses the default comparer, so the rails must be comparable, as StudrailPosition is, by the
	''' polar angle of their insert point.
	''' </summary>
	Public Sub Sort() Implements IRailList.Sort
		_RailList.Sort()
	End Sub


	''' <summary>
	''' Collects the breakpoint positions, merges them with the rails into one list sorted by angle,
	''' sorts the rail list itself as well, and counts the neighbour pairs that form an intermediate
	''' area.
	''' </summary>
	Private Sub SetIntermediateElementsCount()

		' liste der Breakpointpositions von Item holen
		Dim positionService As IStudrailPositionService = m_serviceContainer?.GetService(Of IStudrailPositionService)()
		If positionService IsNot Nothing Then
			_ListOfBreakpointPosition = positionService.ListOfBreakpointPosition
		End If

		' listen mit picking pos zusammenführen und sortieren
		' studrails eintragen
		Dim oListWithStudrailPositions As New List(Of IStudrailPosition)
		' Rails and breakpoints share one list so a breakpoint lying between two rails in angular
		' order separates them and stops that pair from counting.
		For i As Integer = 0 To _RailList.Count - 1
			oListWithStudrailPositions.Add(_RailList(i))
		Next

		' BreaksPos eintragen
		If _ListOfBreakpointPosition IsNot Nothing Then
			For i As Integer = 0 To _ListOfBreakpointPosition.Count - 1
				oListWithStudrailPositions.Add(_ListOfBreakpointPosition(i))
			Next
		End If

		' Sorting needs every element to be comparable; for StudrailPosition the order is by
		' insert-point angle, then by direction.
		oListWithStudrailPositions.Sort()

		' paarweise auswertung der positionen
		Dim dEps As Double = 0.01
		' studrail positionen sortieren
		Me.Sort()

		' anzahl der zwischenteile ermitteln

		_IntermediateElementsCount = 0
		' Pairs each entry with the next, wrapping the last to the first. A pair counts only if
		' neither is a breakpoint and their directions are neither parallel nor opposite within
		' dEps, measured against 180, so in degrees. Example: rails at 0, 90 and 180 degrees with
		' no breakpoints count 0/90 and 90/180, but not 180/0, which is 180, giving 2. An empty
		' list skips the loop and leaves 0; a single rail pairs with itself at angle 0 and also
		' gives 0.
		For pos1 As Integer = 0 To oListWithStudrailPositions.Count - 1
			Dim pos2 As Integer = (pos1 + 1) Mod oListWithStudrailPositions.Count
			If Not (TypeOf oListWithStudrailPositions(pos1) Is IBreakpointPosition) And Not (TypeOf oListWithStudrailPositions(pos2) Is IBreakpointPosition) Then
				Dim dAngleBetween12 As Double = VectorGeo.GetAngleBetweenTwoVectors(oListWithStudrailPositions(pos1).Direction, oListWithStudrailPositions(pos2).Direction)
				If dAngleBetween12 > dEps And dAngleBetween12 < 180 - dEps Then
					_IntermediateElementsCount += 1
				End If
			End If
		Next

		' aufräumen
		oListWithStudrailPositions.Clear()
		oListWithStudrailPositions = Nothing

	End Sub

	''' <summary>
	''' Raises PropertyChanged synchronously on the calling thread.
	''' </summary>
	Protected Sub firePropertyChanged(propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub


End Class
#End Region

''' <summary>
''' Insert point and direction of one position; CompareTo orders positions by the polar angle of the
''' insert point around the origin.
''' </summary>
<Serializable()>
Public Class StudrailPosition
	Implements IStudrailPosition
	Implements System.IComparable

#Region "Private Filed"
	''' <summary>
	''' Default direction points along the x-axis; the second constructor may set Nothing, which
	''' CompareTo and ToString handle.
	''' </summary>
	Protected m_Direction As Vector2D = New Vector2D(1, 0)
	Protected m_InsertPoint As New Vector2D
#End Region

#Region "IStudrailPosition Member"
	Public ReadOnly Property Direction() As SellaVia.Math.Vector2D Implements SOLRITO.Contracts.IStudrailPosition.Direction
		Get
			Return m_Direction
		End Get
	End Property

	Public ReadOnly Property InsertPoint() As SellaVia.Math.Vector2D Implements SOLRITO.Contracts.IStudrailPosition.InsertPoint
		Get
			Return m_InsertPoint
		End Get
	End Property

#End Region


#Region "Constructor"
	Public Sub New()
		' nichts machen
	End Sub

	Public Sub New(insertPoint As Vector2D, direction As Vector2D)
		Me.m_InsertPoint = insertPoint
		Me.m_Direction = direction
	End Sub

#End Region

#Region "Sort Member"

	''' <summary>
	''' Non-generic entry used by the default comparer during sorting; an argument that is not an
	''' IStudrailPosition raises InvalidCastException.
	''' </summary>
	Public Function CompareTo1(obj As Object) As Integer Implements System.IComparable.CompareTo
		Return Me.CompareTo(CType(obj, IStudrailPosition))
	End Function

	''' <summary>
	''' Compares the polar angles of both insert points mapped into [0, 2π). Example: (1,0) gives 0
	''' and (0,-1) gives -π/2 + 2π ≈ 4.712, so (1,0) sorts first. Angles closer than 0.0001 radians
	''' fall back to the direction angles, with a Nothing direction counting as 0; an instance
	''' compared with itself returns 0 at once.
	''' </summary>
	Public Function CompareTo(other As IStudrailPosition) As Integer Implements IStudrailPosition.CompareTo

		If other Is Me Then Return 0

		Dim h As Double = Math.Atan2(Me.InsertPoint.Y, Me.InsertPoint.X)
		If h < 0 Then h += Math.PI * 2
		Dim h0 As Double = Math.Atan2(other.InsertPoint.Y, other.InsertPoint.X)
		If h0 < 0 Then h0 += Math.PI * 2

		' bei gleichen punkten mit richtung sortieren
		If Math.Abs(h - h0) < 0.0001 Then
			h = If(Not Me.Direction Is Nothing, Me.Direction.Angle, 0)

			h0 = If(Not other.Direction Is Nothing, other.Direction.Angle, 0)
		End If
		' sort order angle
		Return h.CompareTo(h0)

	End Function
#End Region

	''' <summary>
	''' Shows the coordinates with two to three decimals, and the direction angle only when a
	''' direction is set.
	''' </summary>
	Public Overrides Function ToString() As String
		If Not m_Direction Is Nothing Then
			Return String.Format("{0}; {1}; {2}", String.Format("x = {0:0.00#}", m_InsertPoint.X), String.Format("y = {0:0.00#}", m_InsertPoint.Y), String.Format("alfa = {0:0.00#}", Me.Direction.Angle))
		Else
			Return String.Format("{0}; {1}", String.Format("x = {0:0.00#}", m_InsertPoint.X), String.Format("y = {0:0.00#}", m_InsertPoint.Y))
		End If
	End Function


End Class

''' <summary>
''' Named holder for positions; PositionList returns the internal list itself, so callers' changes
''' appear here and Clear empties that same list.
''' </summary>
Public Class StudrailPositions
	Implements IStudrailPositions

	Private _Name As String = String.Empty
	Private _PositionList As New List(Of IStudrailPosition)

#Region " Interface Implementation IStudrailPositions"

	Public Function GetMaxTangentialDistance(distanceFromInsertPoint As Double) As Double Implements IStudrailPositions.GetMaxTangentialDistance
		Throw New NotImplementedException("StudrailPositions.GetMaxTangentialDistance")
	End Function

	Public Function GetMinTangentialDistance(distanceFromInsertPoint As Double) As Double Implements IStudrailPositions.GetMinTangentialDistance
		Throw New NotImplementedException("StudrailPositions.GetMinTangentialDistance")
	End Function

	Public ReadOnly Property PositionList() As List(Of IStudrailPosition) Implements IStudrailPositions.PositionList
		Get
			Return Me._PositionList
		End Get
	End Property

	Public Sub Clear()
		Me._PositionList.Clear()
	End Sub

	Public ReadOnly Property Name() As String Implements IStudrailPositions.Name
		Get
			Return Me._Name
		End Get
	End Property

#End Region

	''' <summary>
	''' Konstruktor 
	''' </summary>
	Public Sub New(name As String)
		Me._Name = name
	End Sub

End Class
