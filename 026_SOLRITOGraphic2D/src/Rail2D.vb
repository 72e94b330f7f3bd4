' Draws stud rails in a 2D plan view and lets the user move or rotate them with the mouse.
' StudRailElementPlan renders one rail element as a strip rectangle with a circle per anchor.
' StudRailPlan holds one such child per element and places the group at the rail's insert point.
' When an arrangement service exists, it also registers with the viewport for dragging, clicking
' and hover. During a drag the model is changed through the service first, and the drawing then
' follows by the difference between the old and new model values. Model lengths are divided by 10
' for drawing, and mouse positions are multiplied by 10 on the way back.
Imports System.Drawing
Imports System.Windows.Forms
Imports ASFrame.Extensions

Public Class StudRailElementPlan
    Inherits AbstractBindingPartPicture

    Public Sub New(ByVal viewPort As SellaVia.ViewGraphic.vp_Viewport, ByVal studRailElement As SOLRITO.Contracts.IStudRailElement, ByVal serviceProvider As IServiceProvider)
        MyBase.New(viewPort, serviceProvider)

        ' The colour controller is optional; without it the strip and anchors keep whatever fill
        ' they start with.
        Dim colorController As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)
        
        strip = New SellaVia.ViewGraphic.vp_Rectangle
        MyBase.Add(strip)
        
        '
        ' Binding einrichten
        '
        If Object.ReferenceEquals(colorController, Nothing) = False Then
            strip.FillColor = colorController.StudRailBarColor
            m_bindings.AddOneWay(
                Function() colorController.StudRailBarColor,
                Function() strip.FillColor,
                Nothing)
        End If
        
        ' The strip spans (Length - 2)/10 along x and StripWidth/10 across; for example, Length
        ' 302 and StripWidth 30 give 30 by 3 view units.
        strip.SetValueC(0, 0, (studRailElement.Length - 2) / 10, studRailElement.StripWidth / 10)

        ' Anchor positions are cumulative, because each Distance is added to the previous
        ' position: distances 50, 100 and 100 put anchors at x = 5, 15 and 25.
        Dim dis As Double = 0

        For index As Integer = 0 To studRailElement.Anchors.Count - 1
            ' anker is declared inside the loop, so each binding lambda captures its own circle
            ' rather than the last one.
            Dim anker As New SellaVia.ViewGraphic.vp_Circle
            MyBase.Add(anker)
            
            '
            ' Binding einrichten
            '
            If Object.ReferenceEquals(colorController, Nothing) = False Then
                anker.FillColor = colorController.StudRailAnchorColor
                m_bindings.AddOneWay(
                    Function() colorController.StudRailAnchorColor,
                    Function() anker.FillColor,
                    Nothing)
            End If
            
            dis += studRailElement.Anchors(index).Distance / 10
            ' StripWidth/20 is half the strip height StripWidth/10. The Move below subtracts that
            ' same half-height, so the anchor centres end up on y = 0.
            anker.SetValue(dis, studRailElement.StripWidth / 20, studRailElement.Anchors(index).dk / 20)
        Next index

        Move(0, -studRailElement.StripWidth / 20)
    End Sub

    Private strip As New SellaVia.ViewGraphic.vp_Rectangle

    Public Property FillColor As System.Drawing.Color
        Get
            Return strip.FillColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            strip.FillColor = value
        End Set
    End Property

    ''' <summary>
    ''' Hit testing covers the strip only, so pointing at the part of an anchor circle outside the
    ''' strip does not count.
    ''' </summary>
    Public Overrides Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return strip.IsMouseOver(e)
    End Function

End Class

Public Class StudRailPlan
    Inherits AbstractBindingPartPicture
    Implements SellaVia.ViewGraphic.IDragable
    Implements SellaVia.ViewGraphic.IMouseClick
    Private _studRail As SOLRITO.Contracts.IStudRail
    Private _arrangement As Contracts.IArrangementService
    ''' <summary>
    ''' Tracks the rail's insert point in view units. The Move and Drive overrides shift and turn it
    ''' together with the drawing, so rotations in OnMouseMove pivot about it.
    ''' </summary>
    Private _instertPoint As New SellaVia.ViewGraphic.vp_Point(0, 0)
    Private _offSet As System.Drawing.PointF
    Private _colorController As ColorProxyController

    Public Sub New(ByVal viewPort As SellaVia.ViewGraphic.vp_Viewport, ByVal studRail As SOLRITO.Contracts.IStudRail, ByVal offSet As System.Drawing.PointF, ByVal serviceProvider As IServiceProvider)
        MyBase.New(viewPort, serviceProvider)
        Dim p As New SellaVia.ViewGraphic.vp_Point
        _studRail = studRail
        _offSet = offSet
        _colorController = m_serviceProvider.GetService(Of ColorProxyController)

        For index As Integer = 0 To studRail.Elements.Count - 1
            Dim stripRail As New StudRailElementPlan(Me.Viewport, studRail.Elements(index), serviceProvider)
            If studRail.IsLoadBearing = False Then stripRail.FillColor = Color.LightGoldenrodYellow
            Me.Add(stripRail)
            ' Each element is shifted along x by its distance from the insert point and turned by
            ' the rail angle about p before the whole plan is moved to InsertPoint/10 below.
            ' Non-load-bearing rails get LightGoldenrodYellow here, the same rule that Refresh
            ' applies later.
            stripRail.Move(studRail.Elements(index).DistanceToInsertPoint / 10, 0)
            If studRail.Direction.Angle <> 0 Then
                stripRail.Drive(p, studRail.Direction.Angle)
            End If
        Next index

        Me.Move(studRail.InsertPoint.X / 10, studRail.InsertPoint.Y / 10)

        _arrangement = serviceProvider.GetService(Of Contracts.IArrangementService)

        ' Without an arrangement service the plan is drawn but not interactive; ID carries the
        ' rail's marking and Tag the rail model.
        If _arrangement IsNot Nothing Then
            Me.ID = studRail.Marking
            Me.Tag = _studRail
            allowMouseOver = True
            allowHightlighting = True
            allowMouseClick = True
            ' DirectCast throws InvalidCastException if the viewport does not implement
            ' IDragHandler; Clear uses the same cast to undo this registration.
            DirectCast(Me.Viewport, SellaVia.ViewGraphic.IDragHandler).Add(Me)
        End If
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()
        DirectCast(Me.Viewport, SellaVia.ViewGraphic.IDragHandler).Remove(Me)
    End Sub

    Public Function IsMouseOver(e As System.Windows.Forms.MouseEventArgs) As Boolean Implements SellaVia.ViewGraphic.IDragable.IsMouseOver
        IsMouseOver = MouseOver(e)
    End Function

    Public Sub OnMouseMove(sender As Object, e As SellaVia.ViewGraphic.MouseDragArgs) Implements SellaVia.ViewGraphic.IDragable.OnMouseMove

        Dim minAngle As Double = 5
        Dim minLength As Double = 5
        Dim px As Double = _studRail.InsertPoint.X
        Dim py As Double = _studRail.InsertPoint.Y
        Dim pAngle As Double = _studRail.Direction.Angle

        ' ModifierKeys must equal Keys.Control exactly, so Ctrl with Shift or Alt falls into the
        ' move branch. Rotation always uses step sizes of 5; moving uses 1 only when Alt alone is
        ' held.
        If Control.ModifierKeys = Keys.Control Then

            ' The model is rotated first, and the drawing is then turned by the angle change only:
            ' going from 30 to 45 gives Drive by 15 about _instertPoint. Changes of 0.0001 or less
            ' are not applied.
            If _arrangement.RotateStudRail(
                    _studRail,
                    minAngle,
                    minLength,
                    New SellaVia.Math.Vector2D((Viewport.X_phys(e.X) - _offSet.X) * 10, (Viewport.Y_phys(e.Y) - _offSet.Y) * 10)) = True Then

                pAngle = _studRail.Direction.Angle - pAngle
                If Math.Abs(pAngle) > 0.0001 Then Drive(_instertPoint, pAngle)

                Viewport.Refresh()
            End If
        Else

            '
            ' Wenn ALT gedrückt wird, dann maximale Genauigkeit beim Platzieren wählen.
            '
            If Control.ModifierKeys = Keys.Alt Then
                minAngle = 1
                minLength = 1
            End If

            ' _arrangement is used directly here; the constructor registers the plan with the drag
            ' handler only when the service was found.
            If _arrangement.MoveStudRail(
                        _studRail,
                        minAngle,
                        minLength,
                        New SellaVia.Math.Vector2D((Viewport.X_phys(e.X) - _offSet.X) * 10, (Viewport.Y_phys(e.Y) - _offSet.Y) * 10)) = True Then

                '
                ' Verschiebungswerte ermitteln
                '
                px = (_studRail.InsertPoint.X - px) / 10
                py = (_studRail.InsertPoint.Y - py) / 10
                pAngle = _studRail.Direction.Angle - pAngle

                ' px and py are model deltas scaled to view units: InsertPoint.X going from 1200
                ' to 1250 gives Move(5, …). The move comes first, so any rotation pivots about the
                ' new insert point.
                Move(px, py)
                If Math.Abs(pAngle) > 0.0001 Then Drive(_instertPoint, pAngle)

                Viewport.Refresh()
            End If
        End If
    End Sub

    Public Sub release() Implements SellaVia.ViewGraphic.IDragable.release
        _arrangement.DragDropStudRail()
    End Sub

    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        MyBase.Move(dx, dy, dz)
        _instertPoint.X += dx
        _instertPoint.Y += dy
        _instertPoint.Z += dz
    End Sub

    Public Overrides Sub Drive(ByVal DrivePoint As SellaVia.ViewGraphic.vp_Point, ByVal Angle As Double)
        MyBase.Drive(DrivePoint, Angle)
        SellaVia.ViewGraphic.Geo.DrivePoint_DEG(DrivePoint, _instertPoint, Angle)
    End Sub

    Public Property allowMouseClick As Boolean Implements SellaVia.ViewGraphic.IMouseClick.allowMouseClick
        Get
            Return _allowMouseClick
        End Get
        Set(value As Boolean)
            ' Acts only on a change, so assigning the same value again does not add or remove the
            ' plan at the viewport's click handler a second time.
            If _allowMouseClick <> value Then
                _allowMouseClick = value

                Dim handler As SellaVia.ViewGraphic.IMouseClickHandler = Me.Viewport
                If _allowMouseClick = True Then
                    handler.Add(DirectCast(Me, SellaVia.ViewGraphic.IMouseClick))
                Else
                    handler.Remove(DirectCast(Me, SellaVia.ViewGraphic.IMouseClick))
                End If
            End If
        End Set
    End Property

    Private _allowHightlighting As Boolean
    Public Property allowHightlighting As Boolean Implements SellaVia.ViewGraphic.IMouseClick.allowHightlighting
        Get
            Return _allowHightlighting
        End Get
        Set(value As Boolean)
            _allowHightlighting = value
        End Set
    End Property

    Private _allowMouseOver As Boolean
    Public Property allowMouseOver As Boolean Implements SellaVia.ViewGraphic.IMouseClick.allowMouseOver
        Get
            Return _allowMouseOver
        End Get
        Set(value As Boolean)
            If _allowMouseOver <> value Then
                _allowMouseOver = value

                Dim handler As SellaVia.ViewGraphic.IMouseOverHandler = Me.Viewport
                If _allowMouseOver Then
                    handler.Add(DirectCast(Me, SellaVia.ViewGraphic.IMouseOver))
                Else
                    handler.Remove(DirectCast(Me, SellaVia.ViewGraphic.IMouseOver))
                End If
            End If
        End Set
    End Property

    Private _allowMouseClick As Boolean

    Private _ID As String
    Public Property ID As String Implements SellaVia.ViewGraphic.IMouseClick.ID
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' True as soon as any child reports a hit; for StudRailElementPlan children that means the
    ''' strip rectangle.
    ''' </summary>
    Public Function MouseOver(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements SellaVia.ViewGraphic.IMouseClick.MouseOver
        For index As Integer = 0 To Collection.Count - 1
            If Collection(index).IsMouseOver(e) = True Then Return True
        Next index
        Return False
    End Function

    Public Sub SetHightLighting(ByVal g As System.Drawing.Graphics, ByVal hightLighting As Boolean) Implements SellaVia.ViewGraphic.IMouseClick.SetHightLighting
        Dim color As System.Drawing.Color

        ' Every child must be a StudRailElementPlan or the DirectCast throws. The children are
        ' drawn once in red, and then each one is given the colour read from the last child.
        If hightLighting = True Then
            For index As Integer = 0 To Collection.Count - 1
                Dim plan = DirectCast(Collection.Item(index), StudRailElementPlan)
                color = plan.FillColor
                plan.FillColor = System.Drawing.Color.Red
            Next index

            Draw(g)

            For index As Integer = 0 To Collection.Count - 1
                DirectCast(Collection.Item(index), StudRailElementPlan).FillColor = color
            Next index
        Else
            Draw(g)
        End If
    End Sub

    Public Shadows Property Tag As Object Implements SellaVia.ViewGraphic.IMouseClick.Tag
        Get
            Return MyBase.Tag
        End Get
        Set(value As Object)
            MyBase.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Paint brushes changes for loadbearing Studrails
    ''' </summary>
    Public Shadows Sub Refresh()
        ' Only DefaultRail rails are recoloured. Because this is Shadows, it runs only when called
        ' through a StudRailPlan reference, not through the base type.
        If _studRail.RailType = SOLRITO.Contracts.StudRailType.DefaultRail Then
            For Each element As StudRailElementPlan In Collection
                If _studRail.IsLoadBearing Then
                    If _colorController IsNot Nothing Then element.FillColor = _colorController.StudRailBarColor
                Else
                    element.FillColor = Color.LightGoldenrodYellow
                End If
            Next
        End If
    End Sub
End Class
