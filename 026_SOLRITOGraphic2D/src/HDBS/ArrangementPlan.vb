' Builds the plan view of a stud rail arrangement. ArrangementPlan rebuilds its children from the
' arrangement service's stud rail list on each Calculated event and clears them on Cleared, but
' only when event handling is enabled. Each rail becomes a StudRailPlan, which draws one
' StudRailElementPlan per element, shifts it along the rail, rotates it by the rail direction and
' then moves the whole rail to its insert point, dividing coordinates by 10. When the slab width
' is estimated by the application service, semi-transparent grey shadow rails and elements are
' added. StudRailPlan registers with the viewport's mouse-over and click handlers and highlights
' itself by temporarily swapping its elements' fill colours.
Option Strict Off

Imports System.Runtime.CompilerServices
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions
Imports SellaVia.ViewGraphic.vp_Basis.vp_BasicPicture

Namespace HDBS

	''' <summary>
	''' Plot of the Studrail Arrangement
	''' </summary>
	Public Class ArrangementPlan : Inherits AGraphicItem

#Region "Fields"
		''' <summary>
		''' Its Cleared and Calculated events are subscribed only when m_withEventHandling is set.
		''' </summary>
		Dim calculationService As ICalculationService = Nothing
		''' <summary>
		''' Supplies the StudRailList read by CreateArrangement and by both rail search helpers.
		''' </summary>
		Dim arragementService As IArrangementService = Nothing
		''' <summary>
		''' Passed to every StudRailPlan and forwarded to the dimension plan; the rails are moved by
		''' it in CreateArrangement.
		''' </summary>
		Private _OffSet As New PointF(0, 0)
		''' <summary>
		''' Created once in the constructor, re-added as the last child on each rebuild and disposed
		''' in Dispose.
		''' </summary>
		Private _studRailDimensioning As StudRailDimensionPlan = Nothing
        ''' <summary>
        ''' Set by Init; CreateArrangement and AddShadowRails read it, so Init must run before
        ''' either.
        ''' </summary>
        Private _position As HDBPosition
        ''' <summary>
        ''' Holds the service resolved as AppMeasureUnit; its MainLinearUnit feeds
        ''' MeasurementConverter.
        ''' </summary>
        Private _measurementService As IMeasurementService = Nothing

        ''' <summary>
        ''' Decides both whether calculation events are subscribed and unsubscribed here and how the
        ''' dimension plan is built.
        ''' </summary>
        Private m_withEventHandling As Boolean
#End Region


		Public Sub New(ByVal _Viewport As vp_Viewport _
			, ByVal serviceContainer As IApplicationService,
                       ByVal withEventHandling As Boolean _
			)
			' The same event-handling flag is handed to the dimension plan, so both items react to
			' calculations, or neither does.
			MyBase.New(_Viewport, serviceContainer)

            m_withEventHandling = withEventHandling

			calculationService = serviceContainer.GetService(Of ICalculationService)
            ' The condition here is repeated in Dispose, so only handlers that were added are
            ' removed.
            If m_withEventHandling AndAlso Not calculationService Is Nothing Then
                AddHandler calculationService.Cleared, AddressOf calculationService_Cleared
                AddHandler calculationService.Calculated, AddressOf calculationService_Calculated
            End If

			_measurementService = serviceContainer.GetService(Of AppMeasureUnit)
			arragementService = serviceContainer.GetService(Of IArrangementService)
            _studRailDimensioning = New StudRailDimensionPlan(_Viewport, serviceContainer, m_withEventHandling)

		End Sub

        ''' <summary>
        ''' Removes the calculation handlers so a disposed plan no longer rebuilds or clears itself,
        ''' then disposes the owned dimension plan.
        ''' </summary>
        Public Sub Dispose()
            If m_withEventHandling AndAlso Not calculationService Is Nothing Then
                RemoveHandler calculationService.Calculated, AddressOf calculationService_Calculated
                RemoveHandler calculationService.Cleared, AddressOf calculationService_Cleared

            End If

            If Not _studRailDimensioning Is Nothing Then
                _studRailDimensioning.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' The setter only stores the value and forwards it to the dimension plan; already drawn
        ''' rails keep their place until the next CreateArrangement.
        ''' </summary>
        Property OffSet() As PointF
			Get
				Return _OffSet
			End Get
			Set(ByVal Value As PointF)
				_OffSet = Value
				_studRailDimensioning.OffSet = _OffSet
			End Set
		End Property
		''' <summary>
		''' Bounds come from the dimension plan alone, not from the rails.
		''' </summary>
		Public ReadOnly Property StudRailDimensionBounds() As System.Drawing.RectangleF
			Get
				Return _studRailDimensioning.Bounds
			End Get
		End Property
		''' <summary>
		''' Init must be called before CreateArrangement, which reads _position.
		''' </summary>
		Public Overrides Sub Init(ByRef position As HDBPosition)
			_position = position
            _studRailDimensioning.Init(_position)
		End Sub
		''' <summary>
		''' The specification is not used; printing simply rebuilds the arrangement from the current
		''' rail list.
		''' </summary>
		Public Overrides Sub InitPrinting(ByVal specification As String)
			Me.CreateArrangement()

		End Sub
		Public Overrides Sub Modify(ByVal changedProperty As String)

		End Sub

		Public Overloads Overrides Sub Clear()
			MyBase.Clear()

		End Sub

		''' <summary>
		''' Clearing the calculation also removes every drawn rail and the dimension plan.
		''' </summary>
		Private Sub calculationService_Cleared(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.Clear()
		End Sub

		Private Sub calculationService_Calculated(ByVal sender As System.Object, ByVal e As System.EventArgs)
			CreateArrangement()
		End Sub

		''' <summary>
		''' Clears first, so a null or empty rail list leaves the plan empty. Otherwise adds one
		''' StudRailPlan per rail, optional shadow rails, moves them by the offset, then appends the
		''' dimension plan and notifies it.
		''' </summary>
		Public Sub CreateArrangement()
			Me.Clear()

			If Not arragementService Is Nothing Then
				If Not arragementService.StudRailList Is Nothing Then
					With arragementService.StudRailList
						If .Count > 0 Then
							For i As Integer = 0 To .Count - 1
								MyBase.Add(New StudRailPlan(Me.Viewport, _position, .Item(i), _OffSet, m_serviceProvider, False))
							Next
							' Shadow rails are drawn only when the slab width is estimated, not
							' given.
							If _position.GeometryS.Slab.SlabWidthOption.Equals(ESlabWidthOption.EstimatedByApplicationService) Then
								AddShadowRails()
							End If
							' Applied before the dimension plan is added, so only the rails are
							' shifted here; the dimension plan gets the offset through OffSet.
							Me.Move(_OffSet.X, _OffSet.Y)
							MyBase.Add(_studRailDimensioning)
							' Sent after the dimension plan is a child, so it can measure the
							' finished arrangement.
							_studRailDimensioning.Modify("ArrangementCreated")
						End If
					End With
				End If
			End If
		End Sub

		''' <summary>
		''' Only for plumb alignment. Adds shadow copies of the outermost rails on the right side (X
		''' &gt;= 0), shifted by the converted Right.sb; for intermediate supports it does the same
		''' on the left side (X &lt; 0) with Left.sb. Example: bottom-most right rail at Y = 500
		''' with a converted sb of 120 gives a shadow rail at Y = 380.
		''' </summary>
		Private Sub AddShadowRails()

			'Add ShadowRails only for Anchor on ALignment "Right"
			If _position.AnchorConfigS.Alignment.Equals(EAnchorAlignment.Plumb) AndAlso arragementService.StudRailList.Count > 0 Then
				Dim result = TryCast(_position.Results, IResultHDBS)
				'get the distance to the slab end
				Dim r As IStudrail = getBottomMostRail()
				If Not r Is Nothing Then
					' The search helpers return clones, and the shift is applied to the returned
					' rail before it is drawn.
					r.InsertPoint.Y -= MeasurementConverter(result.Right.sb)
					MyBase.Add(New StudRailPlan(Me.Viewport, _position, r, _OffSet, m_serviceProvider, True))
				End If

                'get the distance to the upper slab end
                Dim t As IStudrail = Me.GetTopMostRail()
                If Not t Is Nothing Then
                    t.InsertPoint.Y += MeasurementConverter(result.Right.sb)
                    MyBase.Add(New StudRailPlan(Me.Viewport, _position, t, _OffSet, m_serviceProvider, True))
                End If
                'get a rail in the lower row
                If _position.Common.SupportType.Equals(ESupportType.IntermediatesSupports) Then
                    Dim rr As IStudrail = getBottomMostRail(False)
                    If Not rr Is Nothing Then
                        rr.InsertPoint.Y -= MeasurementConverter(result.Left.sb)

                        MyBase.Add(New StudRailPlan(Me.Viewport, _position, rr, _OffSet, m_serviceProvider, True))
                    End If
                    'get the distance from the most upper row 
                    Dim tt As IStudrail = Me.GetTopMostRail(False)
                    If Not tt Is Nothing Then
                        tt.InsertPoint.Y += MeasurementConverter(result.Left.sb)
                        MyBase.Add(New StudRailPlan(Me.Viewport, _position, tt, _OffSet, m_serviceProvider, True))
                    End If
                End If

			End If
		End Sub

        ''' <summary>
        ''' Scans the whole list, keeping rails on one side (X &gt;= 0 for rightSide, else X &lt;
        ''' 0). The first match seeds the result and is replaced only by a strictly greater Y, so
        ''' ties keep the earliest rail. Returns Nothing when no rail lies on that side. Example:
        ''' (0,10), (5,30), (-5,50) with rightSide gives a clone of (5,30).
        ''' </summary>
        Private Function GetTopMostRail(Optional rightSide As Boolean = True) As IStudRail
            Dim t As IStudRail = Nothing
            For Each r As IStudRail In arragementService.StudRailList
                If rightSide Then
                    If t Is Nothing And r.InsertPoint.X >= 0 Then
                        t = r.Clone()
                    End If
                    If Not t Is Nothing AndAlso r.InsertPoint.Y > t.InsertPoint.Y AndAlso r.InsertPoint.X >= 0 Then
                        t = r.Clone
                    End If
                Else
                    If t Is Nothing And r.InsertPoint.X < 0 Then
                        t = r.Clone()
                    End If
                    If Not t Is Nothing AndAlso r.InsertPoint.Y > t.InsertPoint.Y AndAlso r.InsertPoint.X < 0 Then
                        t = r.Clone
                    End If
                End If
            Next
            GetTopMostRail = t
        End Function

        ''' <summary>
        ''' Mirror of GetTopMostRail, replacing the candidate on a strictly smaller Y. Example:
        ''' (0,10), (5,30), (-5,-20) with rightSide gives (0,10), and with rightSide False gives
        ''' (-5,-20).
        ''' </summary>
        Private Function getBottomMostRail(Optional rightSide As Boolean = True) As IStudRail
            Dim b As IStudRail = Nothing
            For Each r As IStudRail In arragementService.StudRailList
                If rightSide Then
                    If b Is Nothing And r.InsertPoint.X >= 0 Then
                        b = r.Clone()
                    End If
                    If Not b Is Nothing AndAlso r.InsertPoint.Y < b.InsertPoint.Y AndAlso r.InsertPoint.X >= 0 Then
                        b = r.Clone
                    End If
                Else
                    If b Is Nothing And r.InsertPoint.X < 0 Then
                        b = r.Clone()
                    End If
                    If Not b Is Nothing AndAlso r.InsertPoint.Y < b.InsertPoint.Y AndAlso r.InsertPoint.X < 0 Then
                        b = r.Clone
                    End If
                End If
            Next
            getBottomMostRail = b
        End Function

        ''' <summary>
        ''' Passes the value to Convert together with the service's main linear unit and Linear.mm.
        ''' </summary>
        Private Function MeasurementConverter(ByVal value As Double) As Double
			MeasurementConverter = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(value, _measurementService.MainLinearUnit, Linear.mm)
		End Function
	End Class

	''' <summary>
	''' Plot of the Studrail Element
	''' </summary>
	Public Class StudRailElementPlan : Inherits AbstractBindingPartPicture
		''' <summary>
		''' FillColor below exposes this polygon's fill, which StudRailPlan swaps when highlighting.
		''' </summary>
		Private _strip As New vp_Polygon
		Public Property FillColor As Color
			Get
				Return _strip.FillColor
			End Get
			Set(Value As Color)
				_strip.FillColor = Value
			End Set
		End Property

        ''' <summary>
        ''' Hit testing uses only the strip polygon, so the anchor circles are not hit-tested.
        ''' </summary>
        Overloads Overrides Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
            IsMouseOver = _strip.IsMouseOver(e)
        End Function

        ''' <summary>
        ''' Draws the element in local coordinates with its start at X = 0, lengths divided by 10.
        ''' Regular elements are a rectangle with one circle per anchor; shadow elements are grey
        ''' and 60 transparent, and for non-plumb alignment only a short stub with one anchor is
        ''' drawn.
        ''' </summary>
        Public Sub New(viewPort As vp_Viewport, ByRef position As HDBPosition, ByVal serviceProvider As IServiceProvider, ByVal studRailElement As IStudRailElement, Optional ByVal isShadowElement As Boolean = False, Optional ByVal isDownElement As Boolean = False)
            MyBase.New(viewPort, serviceProvider)
            Dim colorController = m_serviceProvider.GetService(Of ColorProxyController)

            _strip = New vp_Polygon
            MyBase.Add(_strip)
            If Not isShadowElement Then
                ' The one-way binding keeps the strip colour following the controller's colour
                ' after construction.
                If Not ReferenceEquals(colorController, Nothing) Then
                    _strip.FillColor = colorController.StudRailBarColor
                    m_bindings.AddOneWay(Of Color)(Function() colorController.StudRailBarColor, Function() _strip.FillColor, Nothing)
                End If

                ' Rectangle of (Length - 2)/10 by StripWidth/10; Length 500 and StripWidth 60 give
                ' 49.8 by 6.
                _strip.NewPoint(0, 0)
                _strip.NewPointDelta((studRailElement.Length - 2) / 10, 0)
                _strip.NewPointDelta(0, studRailElement.StripWidth / 10)
                _strip.NewPointDelta(-(studRailElement.Length - 2) / 10, 0)
            Else
                _strip.FillColor = Color.LightGray
                _strip.Transparent = 60
                ' Plumb shadow elements use the same full rectangle as regular ones.
                If position.AnchorConfigS.Alignment.Equals(EAnchorAlignment.Plumb) Then
                    _strip.NewPoint(0, 0)
                    _strip.NewPointDelta((studRailElement.Length - 2) / 10, 0)
                    _strip.NewPointDelta(0, studRailElement.StripWidth / 10)
                    _strip.NewPointDelta(-(studRailElement.Length - 2) / 10, 0)
                Else
                    ' Stub width: first anchor distance/10 plus a third of the last anchor
                    ' distance/10. Example: 70 and 240 give 7 + 8 = 15.
                    Dim dx As Double = (studRailElement.Anchors.Item(0).Distance / 10 + studRailElement.Anchors.Item(studRailElement.Anchors.Count - 1).Distance / 3 / 10)
                    ' The down stub sits at the far end, from Length/10 - dx to Length/10, with a
                    ' Bezier edge on its left side; Length 500 and dx 15 give X from 35 to 50.
                    If isDownElement Then
                        Dim start As Double = (studRailElement.Length / 10 - dx)

                        _strip.NewPoint(start, 0)
                        _strip.NewPointDelta(dx, 0)
                        _strip.NewPointDelta(0, studRailElement.StripWidth / 10)
                        _strip.NewPointDelta(-dx, 0)
                        'Draw Ellipse
                        _strip.CreateBezierSegment(New vp_Point(_strip.LastPoint.X - 1, _strip.LastPoint.Y - studRailElement.StripWidth / 3 / 10), New vp_Point(_strip.LastPoint.X + 1, _strip.LastPoint.Y - studRailElement.StripWidth / 2 / 10), New vp_Point(_strip.LastPoint.X, _strip.LastPoint.Y - studRailElement.StripWidth / 10), 20)

                    Else
                        ' The up stub starts at X = 0 and runs dx wide; the Bezier segment forms
                        ' its right edge before closing back to the start.
                        _strip.NewPoint(0, 0)
                        _strip.NewPointDelta(dx, 0)
                        'Draw Ellipse
                        _strip.CreateBezierSegment(New vp_Point(_strip.LastPoint.X - 1, _strip.LastPoint.Y + studRailElement.StripWidth / 3 / 10), New vp_Point(_strip.LastPoint.X + 1, _strip.LastPoint.Y + studRailElement.StripWidth / 2 / 10), New vp_Point(_strip.LastPoint.X, _strip.LastPoint.Y + studRailElement.StripWidth / 10), 20)
                        _strip.NewPointDelta(-dx, 0)
                    End If
                End If
            End If
            ' Anchor Distance is the spacing from the previous anchor, so X is a running sum:
            ' distances 70, 240, 240 give X = 7, 31, 55. Y = StripWidth/20 is the strip's
            ' mid-height.
            If Not isShadowElement Then
                Dim posX As Double = 0
                For iAnchor As Integer = 0 To studRailElement.Anchors.Count - 1
                    Dim anchor As New vp_Circle
                    Me.Add(anchor)
                    If Not ReferenceEquals(colorController, Nothing) Then
                        anchor.FillColor = colorController.StudRailAnchorColor
                        m_bindings.AddOneWay(Of Color)(Function() colorController.StudRailAnchorColor, Function() anchor.FillColor, Nothing)

                    End If

                    posX = posX + studRailElement.Anchors.Item(iAnchor).Distance / 10
                    anchor.SetValue(posX, studRailElement.StripWidth / 20, studRailElement.Anchors.Item(iAnchor).dk / 20)
                Next
            ElseIf position.AnchorConfigS.Alignment.Equals(EAnchorAlignment.Plumb) Then
                Dim posX As Double = 0
                For iAnchor As Integer = 0 To studRailElement.Anchors.Count - 1
                    Dim anchor As New vp_Circle
                    Me.Add(anchor)
                    anchor.FillColor = Color.Gray
                    anchor.Transparent = 60

                    posX = posX + studRailElement.Anchors.Item(iAnchor).Distance / 10
                    anchor.SetValue(posX, studRailElement.StripWidth / 20, studRailElement.Anchors.Item(iAnchor).dk / 20)
                Next
            Else
                ' The down stub gets one circle at the summed distance of all anchors, which is
                ' the last anchor's position, sized from the first anchor's dk.
                If isDownElement Then
                    Dim posX As Double = 0
                    For iAnchor As Integer = 0 To studRailElement.Anchors.Count - 1
                        posX = posX + studRailElement.Anchors.Item(iAnchor).Distance / 10
                    Next
                    Dim anchor As New vp_Circle
                    Me.Add(anchor)
                    anchor.FillColor = Color.Gray
                    anchor.Transparent = 60
                    anchor.SetValue(posX, studRailElement.StripWidth / 20, studRailElement.Anchors.Item(0).dk / 20)
                Else
                    Dim anchor As New vp_Circle()
                    Me.Add(anchor)
                    anchor.FillColor = Color.Gray
                    anchor.Transparent = 60
                    anchor.SetValue(studRailElement.Anchors.Item(0).Distance / 10, studRailElement.StripWidth / 20, studRailElement.Anchors.Item(0).dk / 20)
                End If
            End If
            ' Shifts the element down by half its width, so the rail axis lies on Y = 0.
            Me.Move(0, -studRailElement.StripWidth / 20)
        End Sub
    End Class

    ''' <summary>
    ''' Draws one stud rail as a clickable, highlightable group of element plans, tagged with its
    ''' IStudRail.
    ''' </summary>
    Public Class StudRailPlan : Inherits AbstractBindingPartPicture
        Implements IMouseClick

        'Property Definition
        Private _studRail As IStudRail
        Private _arrangement As IArrangementService

        ''' <summary>
        ''' Follows every Move and Drive of this picture, so it records where the local origin has
        ''' gone.
        ''' </summary>
        Private _instertPoint As New vp_Point(0, 0)
		Private _offSet As PointF
        Private m_serviceContainer As IApplicationService = Nothing
        Private _allowHightlighting As Boolean
		Private _allowMouseOver As Boolean
		Private _allowMouseClick As Boolean
		Private _ID As String

        

		''' <summary>
		''' Each element is moved along the rail by DistanceToInsertPoint/10 and rotated about the
		''' pivot by the rail angle. The whole rail is moved to InsertPoint/10 only afterwards, so
		''' it turns about its own insert point.
		''' </summary>
		Public Sub New(ByVal viewPort As vp_Viewport, ByRef position As HDBPosition, ByVal studRail As IStudRail, ByVal offSet As PointF, ByVal serviceProvider As IServiceProvider, Optional ByVal isShadowRail As Boolean = False)
			MyBase.New(viewPort, serviceProvider)

			' Used as the rotation pivot for every element and shadow stub.
			Dim tempInsertPoint As New vp_Point

			Me.Viewport = viewPort

			_studRail = studRail
			_offSet = offSet

			For i As Integer = 0 To studRail.Elements.Count - 1
				Dim strip = New StudRailElementPlan(Me.Viewport, position, serviceProvider, studRail.Elements.Item(i), isShadowRail, False)
                MyBase.Add(strip)
                strip.Move(studRail.Elements.Item(i).DistanceToInsertPoint / 10, 0)
                If (_studRail.Direction.Angle <> 0) Then
                    strip.Drive(tempInsertPoint, _studRail.Direction.Angle)
                End If    
					
			Next
			''''''''''''''''''''''''''''''''''''''''''''''''''
			If position.GeometryS.Slab.SlabWidthOption.Equals(ESlabWidthOption.EstimatedByApplicationService) Then
				If position.AnchorConfigS.Alignment.Equals(EAnchorAlignment.Parallel) Then
					If studRail.Elements.Count > 0 Then
						'left
						Dim stripElement = studRail.Elements.Item(0)
						Dim strip = New StudRailElementPlan(Me.Viewport, position, serviceProvider, stripElement, True, True)
						MyBase.Add(strip)
						'right
						Dim stripElementRight = studRail.Elements.Item(studRail.Elements.Count - 1)
						Dim stripNext = New StudRailElementPlan(Me.Viewport, position, serviceProvider, stripElementRight, True, False)
						MyBase.Add(stripNext)

						' The left stub is a down element drawn at its far end, so moving it back
						' by Length ends it where the first element starts. Example:
						' DistanceToInsertPoint 0, Length 500, dx 15 puts it from -15 to 0.
						strip.Move((stripElement.DistanceToInsertPoint - stripElement.Length) / 10, 0)
						stripNext.Move((stripElementRight.DistanceToInsertPoint + stripElementRight.Length) / 10, 0)
						If (_studRail.Direction.Angle <> 0) Then
							strip.Drive(tempInsertPoint, _studRail.Direction.Angle)
							stripNext.Drive(tempInsertPoint, _studRail.Direction.Angle)
						End If
						
					End If
				End If
			End If

			' The overridden Move also shifts _instertPoint.
			Me.Move(_studRail.InsertPoint.X / 10, _studRail.InsertPoint.Y / 10, 0)


			_arrangement = serviceProvider.GetService(Of IArrangementService)

			' ID, Tag and mouse registration are set only when an arrangement service is
			' available; setting the flags registers this rail with the viewport.
			If Not _arrangement Is Nothing Then

				Me.ID = studRail.Marking
				Me.Tag = _studRail
				allowMouseOver = True
				allowHightlighting = True

				allowMouseClick = True
			End If
		End Sub



		Public Overrides Sub Clear()
			MyBase.Clear()
		End Sub

		''' <summary>
		''' Keeps _instertPoint moving with the drawn geometry.
		''' </summary>
		Public Overloads Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
			MyBase.Move(dx, dy, dz)
			_instertPoint.X += dx
			_instertPoint.Y += dy
			_instertPoint.Z += dz
		End Sub
		''' <summary>
		''' Rotates _instertPoint with the same pivot and angle as the geometry.
		''' </summary>
		Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
			MyBase.Drive(DrivePoint, Angle)
			Geo.DrivePoint_DEG(DrivePoint, _instertPoint, Angle)
		End Sub


#Region "MouseClick"

        ''' <summary>
        ''' Acts only on a change, so the rail is never added to or removed from the viewport's
        ''' click handler twice. The viewport is cast to IMouseClickHandler.
        ''' </summary>
        Public Property allowMouseClick As Boolean Implements IMouseClick.allowMouseClick
			Get
				Return _allowMouseClick
			End Get
			Set(ByVal Value As Boolean)
				If Not _allowMouseClick = Value Then
					_allowMouseClick = Value
					Dim mouseClickHandler As IMouseClickHandler = Me.Viewport
					If _allowMouseClick Then
						mouseClickHandler.Add(Me)
					Else
						mouseClickHandler.Remove(Me)
					End If
				End If
			End Set
		End Property

		Public Property allowHightlighting As Boolean Implements IMouseClick.allowHightlighting
			Get
				Return _allowHightlighting
			End Get
			Set(Value As Boolean)
                _allowHightlighting = Value
			End Set
		End Property

		''' <summary>
		''' Same change-only registration as allowMouseClick, against the viewport's mouse-over
		''' handler.
		''' </summary>
		Public Property allowMouseOver As Boolean Implements IMouseOver.allowMouseOver
			Get
				Return _allowMouseOver
			End Get
			Set(ByVal Value As Boolean)
				If Not _allowMouseOver = Value Then
					_allowMouseOver = Value
					Dim mouseOverHandler As IMouseOverHandler = Me.Viewport
					If _allowMouseOver Then
						mouseOverHandler.Add(Me)
					Else
						mouseOverHandler.Remove(Me)
					End If
				End If
			End Set
		End Property

		Public Property ID As String Implements IMouseOver.ID
			Get
				Return _ID
			End Get
			Set(ByVal Value As String)
				_ID = Value
			End Set
		End Property

		''' <summary>
		''' True as soon as any child element's strip is under the cursor.
		''' </summary>
		Public Function MouseOver(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IMouseOver.MouseOver
			For i As Integer = 0 To Collection.Count - 1 Step 1
				If Collection.Item(i).IsMouseOver(e) Then
					Return True
				End If
			Next
			Return False
		End Function
        ''' <summary>
        ''' Stores each element's fill colour keyed by the element, paints the strips red, draws,
        ''' then restores the colours; the anchor colours are not changed. Each child is cast to
        ''' StudRailElementPlan, which holds for the children the constructor adds.
        ''' </summary>
        Sub SetHightLighting(ByVal g As System.Drawing.Graphics, ByVal hightLighting As Boolean) Implements IMouseClick.SetHightLighting

            If hightLighting Then
                Dim tmp As New Hashtable
                For i As Integer = 0 To Collection.Count - 1 Step 1
                    Dim studRailElementPlan As StudRailElementPlan = Collection.Item(i)
                    tmp.Add(studRailElementPlan, studRailElementPlan.FillColor)
                    studRailElementPlan.FillColor = Color.Red
                Next
                Draw(g)
                For i As Integer = 0 To Collection.Count - 1 Step 1
                    Dim studRailElementPlan As StudRailElementPlan = Collection.Item(i)
                    studRailElementPlan.FillColor = CType(tmp.Item(studRailElementPlan), Color)
                Next
            Else
				Draw(g)
			End If
		End Sub

#End Region

		''' <summary>
		''' Forwards to the base Tag and exposes it through IMouseOver; the constructor stores the
		''' IStudRail here.
		''' </summary>
		Overloads Property Tag As Object Implements IMouseOver.Tag
			Get
				Return MyBase.Tag
			End Get
			Set(ByVal Value As Object)
				MyBase.Tag = Value
			End Set
        End Property

    End Class
End Namespace
