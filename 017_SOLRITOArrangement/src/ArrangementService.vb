' Keeps the stud-rail layout of the current position in step with the calculation service and with
' manual edits. After load wiring, a Calculated event builds rails through Arrangement and stores
' the list on the position. For editable layouts it then derives anchor distances, the largest
' tangential spacing between neighbouring rails and each rail's load-bearing flag against the
' ucrit perimeter. Move, rotate, insert, remove and drop edits go through the motion corridors and
' rerun the spacing check, and all but removal also rerun the perimeter check; each of these edits
' marks the layout as manual. HDBS layouts are frozen, which blocks moving, rotating and dropping.
' OnApplicationServiceLoadFinished must run before any of this, as it fills the service fields.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Text
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports HdbZ.Contracts

Public Class ArrangementService
    Implements IArrangementService
    Implements IView
    ''' <summary>
    ''' Raised with operation names such as "New", "Clear", "DragDropStudRail", "InsertStudRail" and
    ''' "RemoveStudRail" rather than with property names.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private _ApplicationService As IApplicationService = Nothing
    Private _ViewController As IViewController = Nothing
    Private _Calculation As ICalculationService
    ''' <summary>
    ''' Taken from the calculation strategy when it implements ICalculationResults; reset to Nothing
    ''' at the start of every Calculated event.
    ''' </summary>
    Private _Results As ICalculationResults
    Private _StudRailList As IRailList = Nothing
    Private _Arrangement As IArrangement = Nothing
    ''' <summary>
    ''' Comes from the position service at load; while it is Nothing, MoveStudRail and
    ''' RotateStudRail return False.
    ''' </summary>
    Private _MotionCorridors As IMotionCorridors(Of IStudRail)
    ''' <summary>
    ''' Holds the first rail touched in the current drag until DragDropStudRail resets it.
    ''' </summary>
    Private _DragStudRail As IStudRail = Nothing
    Private _Position As SOLRITO.Project.HDBPosition = Nothing
    Private _IsFrozen As Boolean = False


    Public ReadOnly Property Name As String Implements IArrangementService.Name
        Get
            Return Me.GetType.Name
        End Get
    End Property
    ''' <summary>
    ''' Both anchor distances are lengths along a rail from its insert point, in millimetres, set by
    ''' SetDistanceToAnchor and used by CalculateTangentialDistannces.
    ''' </summary>
    Private _DistanceToDmAnchor As Double
    Private _DistanceToLastAnchor As Double
    ''' <summary>
    ''' Largest neighbour spacing at the inner and outer anchor, in millimetres; the Get methods
    ''' convert them to the requested unit.
    ''' </summary>
    Private _maxDistanceInSide As Double
    Private _maxDistanceOutSide As Double
    Private _perimeterService As IPerimeterService = Nothing
    ''' <summary>
    ''' Stored inverted as IsSafeArrangement on the position, so the setter writes through _Position
    ''' and needs it set. Clear and failed calculations set it True; manual edits set it False.
    ''' </summary>
    Public Property Automatic As Boolean Implements IArrangementService.Automatic
        Get
            Return Not (_Position.Arrangement.IsSafeArrangement)
        End Get
        Private Set(value As Boolean)
            _Position.Arrangement.IsSafeArrangement = Not (value)
        End Set
    End Property
    Public ReadOnly Property StudRailList() As IRailList Implements IArrangementService.StudRailList
        Get
            ' Lazily replaces a Nothing list with an empty one; Calculation_Calculated relies on
            ' this to give the position an empty list rather than Nothing.
            If _StudRailList Is Nothing Then
                _StudRailList = New StudrailList(_ApplicationService)
            End If
            Return _StudRailList
        End Get
    End Property
    Public Property IsFrozen As Boolean Implements IArrangementService.IsFrozen
        Get
            Return _IsFrozen
        End Get
        Set(value As Boolean)
            _IsFrozen = value
        End Set
    End Property

#Region "IDisposeable Members"
    Private disposedValue As Boolean = False        ' damit Aufrufe überflüssig sind.
    ''' <summary>
    ''' Detaches from the view controller and unhooks both calculation events, so the service gets
    ''' no further callbacks. The flag is set even when called with disposing False.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Im Dispose-Vorgang aufzuräumende Ressourcen (verwaltete und nicht verwaltete Ressourcen) 
                ' freigeben
                If Not _ViewController Is Nothing Then
                    _ViewController.Detach(Me)
                End If
                _ViewController = Nothing

                If Not _Calculation Is Nothing Then
                    RemoveHandler _Calculation.Cleared, AddressOf Calculation_Cleared
                    RemoveHandler _Calculation.Calculated, AddressOf Calculation_Calculated
                End If
                _Calculation = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Nicht verändern. Die Bereinigung bitte ganz oben in Dispose(ByVal disposing As Boolean) erledigen                
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
    ''' <summary>
    ''' _Position starts from the model here and is later refreshed by ModelPropertyChanged on
    ''' "IModel".
    ''' </summary>
    Private Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished
        Me._ApplicationService = sender
        Me._ViewController = _ApplicationService.GetService(Of IViewController)()
        Me._perimeterService = sender.GetService(Of IPerimeterService)
        Me._Arrangement = New Arrangement(_ApplicationService)
        If Not _ViewController Is Nothing Then
            _ViewController.Attach(Me)
            _Position = _ViewController.Model
        End If
        Me._Calculation = sender.GetService(Of SOLRITO.Contracts.ICalculationService)()
        If Not _Calculation Is Nothing Then
            AddHandler _Calculation.Cleared, AddressOf Calculation_Cleared
            AddHandler _Calculation.Calculated, AddressOf Calculation_Calculated
        End If
        Dim strategieService As IStudrailPositionService = sender.GetService(Of SOLRITO.Contracts.IStudrailPositionService)()
        If Not strategieService Is Nothing Then
            _MotionCorridors = strategieService.MotionCorridors
        End If
    End Sub

    ''' <summary>
    ''' Automatic is only touched when a position exists, because its setter writes through
    ''' _Position.
    ''' </summary>
    Public Sub Clear()
        If (Not _StudRailList Is Nothing) Then
            _StudRailList.Clear()
        End If
        If Not _Position Is Nothing Then
            Automatic = True
        End If
        OnPropertyChanged("Clear")
    End Sub
    Private Sub Calculation_Cleared(sender As Object, e As EventArgs)
        Clear()
    End Sub

    ''' <summary>
    ''' SOLRITO rails stay editable. Order matters: the anchor distances must be set before the
    ''' tangential spacing uses them.
    ''' </summary>
    Private Function CreateStudRailListSOLRITO() As Boolean
        _IsFrozen = False

        ' If the strategy is not ICalculationResults, _Results keeps the Nothing set by
        ' Calculation_Calculated and the method returns False.
        If (TypeOf _Calculation.CalculationStrategy Is ICalculationResults) Then
            _Results = TryCast(_Calculation.CalculationStrategy, ICalculationResults)
        End If

        If Not _Results Is Nothing And Not _Arrangement Is Nothing Then
            _StudRailList = _Arrangement.Create(_Results)
            ' The position and this service share the same list instance, so later edits here show
            ' up on the position.
            _Position.RailList = _StudRailList
            ' SetDistanceToAnchor fills the anchor distances that CalculateTangentialDistannces
            ' reads.
            SetDistanceToAnchor()
            CalculateTangentialDistannces()
            CheckRailsCutsPerimeter()
            OnPropertyChanged("New")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' HDBS rails are frozen and get neither anchor distances, spacing nor perimeter checks.
    ''' </summary>
    Private Function CreateStudRailListHDBS() As Boolean
        _IsFrozen = True

        If (TypeOf _Calculation.CalculationStrategy Is ICalculationResults) Then
            _Results = TryCast(_Calculation.CalculationStrategy, ICalculationResults)
        End If

        If Not _Results Is Nothing And Not _Arrangement Is Nothing Then
            _StudRailList = _Arrangement.Create(_Results)
            _Position.RailList = _StudRailList
            OnPropertyChanged("New")
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Any path that does not return early falls through to the reset below: the list is dropped,
    ''' the position receives a fresh empty list and the layout is marked automatic.
    ''' </summary>
    Private Sub Calculation_Calculated(sender As Object, e As EventArgs)
        _Results = Nothing
        If (Not _Position Is Nothing) Then
            ' And binds tighter than Or. So this holds for every SOLRITO position, and for
            ' HDBV only when there is no Pririra strategy.
            If (_Position.Common.Product = EProduct.HDB Or _Position.Common.Product = EProduct.HDBV And _Calculation.PririraCalculationStrategy Is Nothing) Then
                If (_Calculation.Status.OK) Then
                    If (_Position.IsHDBS) Then
                        If (CreateStudRailListHDBS()) Then
                            Return
                        End If
                    Else
                        ' A Plain arrangement returns without the reset, so the previous list and
                        ' Automatic flag stay as they were.
                        If (_Position.Arrangement.Art = EnumDictionary.HDBArt.Plain) Then
                            Return
                        End If
                        If (CreateStudRailListSOLRITO()) Then
                            Return
                        End If
                    End If
                End If
            End If
            _StudRailList = Nothing
            _Position.RailList = StudRailList
            Automatic = True
            OnPropertyChanged("New")
        End If

    End Sub

    ''' <summary>
    ''' Arguments go to the motion corridors unchanged, and their result is returned.
    ''' </summary>
    Public Function MoveStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean Implements IArrangementService.MoveStudRail
        If (_MotionCorridors Is Nothing Or _IsFrozen = True) Then Return False
        If (_DragStudRail Is Nothing) Then
            _DragStudRail = studRail
        End If
        Return _MotionCorridors.MoveStudRail(studRail, dx, dy, movePoint)
    End Function

    Public Function RotateStudRail(studRail As IStudRail, dx As Double, dy As Double, movePoint As Vector2D) As Boolean Implements IArrangementService.RotateStudRail
        If (_MotionCorridors Is Nothing Or _IsFrozen = True) Then Return False
        If (_DragStudRail Is Nothing) Then
            _DragStudRail = studRail
        End If
        Return _MotionCorridors.RotateStudRail(studRail, dx, dy, movePoint)
    End Function

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Ends a move or rotate: sorts the rails, recomputes spacing and load-bearing flags and marks
    ''' the layout manual. The anchor distances are not recomputed; those from the last calculation
    ''' are reused.
    ''' </summary>
    Public Sub DragDropStudRail() Implements IArrangementService.DragDropStudRail
        If _IsFrozen = True Then Return
        _StudRailList.Sort()
        CalculateTangentialDistannces()
        CheckRailsCutsPerimeter()
        Automatic = False
        OnPropertyChanged("DragDropStudRail")
        _DragStudRail = Nothing
    End Sub

    Public Sub ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements IView.ModelPropertyChanged
        ' Only a changed "IModel" is handled; it rebinds the position.
        Select Case e.PropertyName
            Case "IModel"
                _Position = _ViewController.Model

        End Select
    End Sub

    ''' <summary>
    ''' Removing a rail reruns only the spacing, since each load-bearing flag depends on its own
    ''' rail alone. For an IHDBZPosition the list is untouched; only the manual flag and the
    ''' notification change.
    ''' </summary>
    Public Function RemoveElement(element As Object) As Boolean Implements IArrangementService.RemoveElement
        If TypeOf element Is IStudRail Then
            If (_StudRailList Is Nothing) Then Return False
            Dim studRail As IStudRail = TryCast(element, IStudRail)
            If (_StudRailList.Contains(studRail)) Then
                _StudRailList.Remove(studRail)
                CalculateTangentialDistannces()
                Automatic = False
                OnPropertyChanged("RemoveStudRail")
                Return True
            End If
        ElseIf TypeOf element Is IHDBZPosition Then
            Automatic = False
            OnPropertyChanged("RemoveStudRail")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds a clone of element rather than element itself. Its target point starts at the
    ''' reference's insert point, goes 100 along the reference's unit direction, then adds
    ''' v_R.Normal scaled by 50. For an insert point (0,0) and direction (2,0), the first step gives
    ''' (100,0). The clone is moved there through the corridors, then sorting, spacing and perimeter
    ''' checks run as after a drop.
    ''' </summary>
    Public Function InsertElement(element As Object, referenceElement As Object) As Boolean Implements IArrangementService.InsertElement
        If (element Is Nothing Or referenceElement Is Nothing) Then Return False
        If (TypeOf element Is IStudRail) Then
            Dim studRail As IStudRail = TryCast(element, IStudRail)
            Dim referenceStudRail As IStudRail = TryCast(referenceElement, IStudRail)
            Dim clone As IStudRail = studRail.Clone()
            _StudRailList.Add(clone)
            Dim dist As Double = 100
            Dim v_Anker = New Vector2D(referenceStudRail.InsertPoint.X, referenceStudRail.InsertPoint.Y)
            Dim v_R = New Vector2D(referenceStudRail.Direction.X, referenceStudRail.Direction.Y)
            v_R.Normalize()
            v_R = v_R * dist
            v_Anker = v_Anker + v_R
            v_Anker = v_Anker + v_R.Normal * 50
            _MotionCorridors.MoveStudRail(clone, 0, 0, v_Anker)
            _StudRailList.Sort()
            CalculateTangentialDistannces()
            CheckRailsCutsPerimeter()
            Automatic = False
            OnPropertyChanged("InsertStudRail")
            Return True
        ElseIf (TypeOf element Is IHDBZPosition) Then

            Automatic = False
            OnPropertyChanged("InsertStudRail")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The target is the slab's dm in millimetres, or the zone C anchor distance when the strategy
    ''' supplies one. Only the first rail whose first element starts at its insert point (offset
    ''' below 0.0001) is used. Then Exit For ends the scan. If no rail qualifies, the values from
    ''' the previous run stay.
    ''' </summary>
    Private Sub SetDistanceToAnchor()
        If (_StudRailList Is Nothing) Then Return
        Dim distanceToDMAnker As Double = _Position.Geometry.Slab.dm.Value(Linear.mm)
        If (TypeOf _Calculation.CalculationStrategy Is IAnchorDistanceZoneC) Then
            distanceToDMAnker = DirectCast(_Calculation.CalculationStrategy, IAnchorDistanceZoneC).AnchorDistanceZoneC
        End If
        For i As Integer = 0 To _StudRailList.Count - 1

            If (_StudRailList.Item(i).Elements.Count > 0) Then
                If (_StudRailList.Item(i).Elements.Item(0).DistanceToInsertPoint < 0.0001) Then
                    Dim minDistance As Double = Double.MaxValue
                    Dim length As Double = _StudRailList.Item(i).Elements.Item(0).DistanceToInsertPoint
                    ' Walks cumulative anchor positions and keeps the one nearest the target,
                    ' stopping once the gap grows. Anchor distances 50, 100, 100 give positions
                    ' 50, 150 and 250; for a target of 180 the gaps are 130, 30 and 70, so 150 is
                    ' kept.
                    For j As Integer = 0 To _StudRailList.Item(i).Elements.Item(0).Anchors.Count - 1
                        length += _StudRailList.Item(i).Elements.Item(0).Anchors.Item(j).Distance
                        Dim currentDist = Math.Abs(length - distanceToDMAnker)
                        If (currentDist < minDistance) Then
                            minDistance = currentDist
                            _DistanceToDmAnchor = length
                        ElseIf (currentDist > minDistance) Then
                            Exit For
                        End If
                    Next


                    ' Under an ETA design code the search result is replaced by the target
                    ' itself. For bottom plates and single foundations it is cut to 80 %, so a target of
                    ' 200 gives 160.
                    If _Position.Common.DesignCode.Contains("ETA") Then
                        Select Case _Position.Geometry.Slab.SlabType
                            Case EnumDictionary.SlabTyp.BottomPlate, EnumDictionary.SlabTyp.SingleFoundation
                                _DistanceToDmAnchor = 0.8 * distanceToDMAnker
                            Case Else
                                _DistanceToDmAnchor = distanceToDMAnker
                        End Select
                    End If

                    ' The outer distance is the last element's offset plus the sum of all its
                    ' anchor distances.
                    Dim lastindex As Integer = _StudRailList.Item(i).Elements.Count - 1
                    length = _StudRailList.Item(i).Elements.Item(lastindex).DistanceToInsertPoint
                    For j As Integer = 0 To _StudRailList.Item(i).Elements.Item(lastindex).Anchors.Count - 1
                        length += _StudRailList.Item(i).Elements.Item(lastindex).Anchors.Item(j).Distance
                    Next
                    _DistanceToLastAnchor = length
                    Exit For
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Merges rails with breakpoints, sorts them, and compares each entry with the next, wrapping
    ''' from the last to the first. Pairs that touch a breakpoint are skipped. Each spacing is the
    ''' gap between the points at the anchor distance along both unit directions. With rails at
    ''' (100,0) facing (1,0) and (0,100) facing (0,1) and a distance of 200, the points are (300,0)
    ''' and (0,300), about 424.3 apart. A single rail pairs with itself and gives 0.
    ''' </summary>
    Private Sub CalculateTangentialDistannces()
        _maxDistanceInSide = 0
        _maxDistanceOutSide = 0
        Dim strategieService As IStudrailPositionService = _ApplicationService.GetService(Of IStudrailPositionService)()

        If (_StudRailList Is Nothing) Then Return
        Dim positions As New List(Of IStudrailPosition)
        For i As Integer = 0 To _StudRailList.Count - 1
            positions.Add(_StudRailList.Item(i))
        Next i
        Dim breaks As List(Of IBreakpointPosition) = strategieService.ListOfBreakpointPosition
        For i As Integer = 0 To breaks.Count - 1
            positions.Add(breaks.Item(i))
        Next i
        positions.Sort()

        For i As Integer = 0 To positions.Count - 1
            Dim iNext As Integer = (i + 1) Mod positions.Count
            If (TypeOf positions.Item(i) Is Contracts.IBreakpointPosition Or TypeOf positions.Item(iNext) Is Contracts.IBreakpointPosition) Then Continue For
            Dim actInsertPoint As Vector2D = positions.Item(i).InsertPoint
            Dim nextInsertPoint As Vector2D = positions.Item(iNext).InsertPoint
            Dim actDirection As Vector2D = positions.Item(i).Direction
            Dim nextDirection As Vector2D = positions.Item(iNext).Direction
            actDirection = actDirection / actDirection.Abs
            nextDirection = nextDirection / nextDirection.Abs
            Dim distance As Double = (nextInsertPoint - actInsertPoint + _DistanceToDmAnchor * (nextDirection - actDirection)).Length
            If (distance > _maxDistanceInSide) Then _maxDistanceInSide = distance
            distance = (nextInsertPoint - actInsertPoint + _DistanceToLastAnchor * (nextDirection - actDirection)).Length
            If (distance > _maxDistanceOutSide) Then _maxDistanceOutSide = distance
        Next i
        positions.Clear()
        positions = Nothing
    End Sub
    ''' <summary>
    ''' Converts the stored millimetre value to the requested unit.
    ''' </summary>
    Public Function GetMaxTangentialDistanceInSide(unit As MeasurementUnit(Of Linear)) As Double Implements IArrangementService.GetMaxTangentialDistanceInSide
        Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_maxDistanceInSide, Linear.mm, unit)
    End Function
    Public Function GetMaxTangentialDistanceOutSide(unit As MeasurementUnit(Of Linear)) As Double Implements IArrangementService.GetMaxTangentialDistanceOutSide
        Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_maxDistanceOutSide, Linear.mm, unit)
    End Function

    ''' <summary>
    ''' A SOLRITO rail is load-bearing when a segment from its insert point along its
    ''' direction, Length * 10 long, meets any line or arc of the "ucrit" perimeter. Other rail
    ''' types keep their flag. Without ucrit or rails, nothing changes.
    ''' </summary>
    Private Sub CheckRailsCutsPerimeter()
        Dim perimeterList As List(Of IPerimeter) = _perimeterService.PerimeterList
        Dim ucrit As IPerimeter = perimeterList.Where(Function(n) n.ID = "ucrit").FirstOrDefault()
        If (ucrit Is Nothing Or _StudRailList Is Nothing) Then Return
        If (_StudRailList.Count = 0) Then Return

        For Each studRail As IStudRail In _StudRailList
            If (studRail.RailType = StudRailType.DefaultRail) Then

                ' The segment runs from the insert point along the unit direction for Length * 10,
                ' to form the end point used in both intersection tests.
                Dim endPoint As New SellaVia.Math.Vector2D(studRail.Direction.X, studRail.Direction.Y)
                endPoint.Normalize()
                endPoint *= studRail.Length * 10
                endPoint += studRail.InsertPoint
                Dim isCutting As Boolean = False

                ' Arcs are tested only when no straight line of the net is hit.
                For Each line As IPerimeterLine In ucrit.Net.LineList
                    If (Not SellaVia.Math.VectorGeo.IntersectionLineLine(studRail.InsertPoint, endPoint, New SellaVia.Math.Vector2D(line.StartPoint), New SellaVia.Math.Vector2D(line.EndPoint), True, True) Is Nothing) Then
                        isCutting = True
                        Exit For
                    End If
                Next line
                If Not isCutting Then
                    For Each arc As IPerimeterArc In ucrit.Net.ArcList
                        If (Not SellaVia.Math.VectorGeo.IntersectionLineArc(studRail.InsertPoint, endPoint, New SellaVia.Math.Vector2D(arc.MPoint), New SellaVia.Math.Vector2D(arc.StartPoint), New SellaVia.Math.Vector2D(arc.EndPoint), True) Is Nothing) Then
                            isCutting = True
                            Exit For
                        End If
                    Next arc
                End If
                ' The flag is rewritten on every run, so a rail moved off ucrit loses it.
                studRail.IsLoadBearing = isCutting
            End If
        Next studRail
    End Sub

End Class
