' Draws one opening of a part as a filled contour and a dark inner-shadow polygon, and lets the
' user drag it on a 10-unit grid. The size and centre are read from the Opening in centimetres
' when it is built and are kept in the four private doubles. A round opening is marked by a height
' of 0 and uses its width as the diameter. During a drag, IsMouseOver records the grab offset,
' OnMouseMove moves the shapes and raises Dragged, and release snaps the final centre and writes
' it back to the Opening through the view controller.
Imports System.Drawing
Imports System.Windows.Forms
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Math
Imports SellaVia.ViewGraphic
Imports SellaVia.Measurement


Public Class OpeningGraphic
    Inherits vp_PartPicture
    Implements IDragable
    ''' <summary>
    ''' Width, height and centre in cm; _dy = 0 selects the round drawing and the round branches of
    ''' A–D.
    ''' </summary>
    Private _dx, _dy, _xs, _ys As Double
    Private _opening As Opening
    ''' <summary>
    ''' Offset between the drawn bounds centre and XS/YS at the moment of grabbing, subtracted again
    ''' in release.
    ''' </summary>
    Private midPoint As New PointD()
    ''' <summary>
    ''' Grid step for snapping drag positions, in the same cm units as the sizes.
    ''' </summary>
    Private marginStep As Double = 10.0
    Private m_serviceContainer As IApplicationService = Nothing
    Private m_contour As vp_AreaBasis
    Private m_innerShadow As vp_AreaBasis
    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm
    ''' <summary>
    ''' Raised after every drag step so that listeners can redraw what depends on this opening's
    ''' position.
    ''' </summary>
    Public Event Dragged(ByRef opening As OpeningGraphic)
    Public Sub New(ByVal _Viewport As vp_Viewport, ByRef opening As Opening, serviceContainer As IApplicationService)
        MyBase.New(_Viewport)
        Me.ServiceContainer = serviceContainer
        _dx = opening.dx(measurementUnit)
        _dy = opening.dy(measurementUnit)
        _xs = opening.xs(measurementUnit)
        _ys = opening.ys(measurementUnit)
        _opening = opening
        ' A zero height means a round opening with diameter _dx.
        If _dy = 0 Then
            Dim radius = _dx / 2
            Dim c1 = New vp_Circle(_Viewport)
            MyBase.Add(c1)
            c1.SetValue(Xs, Ys, radius)
            m_contour = c1
            ' Fills the contour with the cover's background colour so the opening looks cut out,
            ' or with white when there is no cover.
            If MyBase.Viewport?.Cover IsNot Nothing Then
                DirectCast(c1, vp_AreaBasis).FillColor = MyBase.Viewport.Cover.BackColor
            Else
                DirectCast(c1, vp_AreaBasis).FillColor = Color.White
            End If

            ' The shadow is a crescent: the first loop walks 181 points (225° to 405°) along the
            ' contour circle, and the second walks back from 29° to -120° around a centre shifted
            ' by +1 in x and -1 in y, which closes the outline.
            Dim p1 = New vp_Polygon
            MyBase.Add(p1)
            Dim CS As PointF = New PointF(Xs, Ys)           'middle
            Dim CSR As PointF = New PointF(Xs + 1, Ys - 1)  'right shadow
            For i As Double = 225 To 405
                p1.NewPoint(Math.Sin(i * (2 * Math.PI / 360)) * radius + CS.X, Math.Cos(i * (2 * Math.PI / 360)) * radius + CS.Y)
            Next
            For i As Double = 29 To -120 Step -1
                Dim CS3r = Math.Abs(315 - i)
                Dim r = radius
                p1.NewPoint(Math.Sin(i * (2 * Math.PI / 360)) * r + CSR.X, Math.Cos(i * (2 * Math.PI / 360)) * r + CSR.Y)
            Next


            DirectCast(p1, vp_AreaBasis).FillColor = Color.Black
            m_innerShadow = p1
        Else
            ' Axis-aligned rectangle centred on (Xs, Ys) with width dx and height dy.
            Dim r1 = New vp_Rectangle()
            MyBase.Add(r1)
            m_contour = r1
            DirectCast(r1, vp_RectangleP).SetValue(Xs - dx / 2, Ys - dy / 2, Xs + dx / 2, Ys + dy / 2)
            If MyBase.Viewport?.Cover IsNot Nothing Then
                DirectCast(r1, vp_AreaBasis).FillColor = MyBase.Viewport.Cover.BackColor
            Else
                DirectCast(r1, vp_AreaBasis).FillColor = Color.White
            End If

            Dim p1 = New vp_Polygon
            MyBase.Add(p1)
            ' The shadow wedge has depth r, a tenth of the shorter side; for example, 100 × 50
            ' gives r = 5.
            Dim r = Math.Min(DX / 10, dy / 10)
            p1.NewPoint(Xs - dx / 2, Ys - dy / 2)
            p1.NewPoint(Xs - dx / 2 + r, Ys + dy / 2 - r)
            p1.NewPoint(Xs + dx / 2, Ys + dy / 2)
            p1.NewPoint(Xs - dx / 2, Ys + dy / 2)


            DirectCast(p1, vp_AreaBasis).FillColor = Color.Black
            m_innerShadow = p1
        End If

        ' Computes the bounds once, after both shapes are added, so that hit tests and drags see
        ' the full extent.
        SetBounds()
    End Sub
    Public Overloads Property ServiceContainer As IApplicationService
        <DebuggerStepThrough>
        Get
            Return m_serviceContainer
        End Get
        Private Set
            m_serviceContainer = Value
        End Set
    End Property
    ''' <summary>
    ''' Turns the caller's point into the base class position by subtracting half the width and half
    ''' the height (the diameter for round openings) and adding the stored centre, e.g. dx = 40, dy
    ''' = 0, xs = 100 and x = 10 give 90.
    ''' </summary>
    Public Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double)
        x -= dx / 2
        y -= CDbl(IIf(dy = 0, dx, dy)) / 2
        x += xs
        y += ys
        MyBase.MoveTo(x, y)
    End Sub
    Public ReadOnly Property DX As Double
        Get
            Return _dx
        End Get
    End Property
    Public ReadOnly Property DY As Double
        Get
            Return _dy
        End Get
    End Property
    Public ReadOnly Property XS As Double
        Get
            Return _xs
        End Get
    End Property
    Public ReadOnly Property YS As Double
        Get
            Return _ys
        End Get
    End Property
    Public ReadOnly Property Opening As Opening
        Get
            Return _opening
        End Get
    End Property
    ''' <summary>
    ''' Converts the mouse pixel to physical units and tests it against the bounds, edges included.
    ''' </summary>
    Public Function IsMouseOver(e As MouseEventArgs) As Boolean Implements IDragable.IsMouseOver
        Dim returnValue As Boolean
        If Viewport.X_phys(e.X) >= Bounds.Left AndAlso Viewport.X_phys(e.X) <= Bounds.Right AndAlso Viewport.Y_phys(e.Y) >= Bounds.Top AndAlso Viewport.Y_phys(e.Y) <= Bounds.Bottom Then
            returnValue = True
        Else
            returnValue = False
        End If
        If returnValue Then
            ' Dragging unit is cm
            SetBounds()
            ' CInt rounds the offset to an integer before it is stored.
            midPoint.X = CInt(Bounds.Left + Bounds.Width / 2 - Xs)
            midPoint.Y = CInt(Bounds.Top + Bounds.Height / 2 - Ys)
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' The target centre is the mouse position plus half the size, snapped down to the grid: mouse
    ''' x = 123, width 40 gives 123 + 20 - 3 = 140. VB Mod keeps the sign, so negative positions
    ''' snap toward zero.
    ''' </summary>
    Public Sub OnMouseMove(ByVal sender As Object, ByVal e As MouseDragArgs) Implements IDragable.OnMouseMove
        SetBounds()
        Dim t_x = 0.0
        Dim t_y = 0.0
        t_x = Viewport.X_phys(e.X) + Bounds.Width / 2 - (Viewport.X_phys(e.X) Mod marginStep)
        t_y = Viewport.Y_phys(e.Y) + Bounds.Height / 2 - (Viewport.Y_phys(e.Y) Mod marginStep)
        t_x = t_x - (t_x Mod marginStep)
        t_y = t_y - (t_y Mod marginStep)
        ' Shift keeps the current x and Control keeps the current y; because the test is for
        ' equality, holding both locks neither axis.
        If Control.ModifierKeys = Keys.Shift Then
            t_x = Bounds.Left + Bounds.Width / 2
        ElseIf Control.ModifierKeys = Keys.Control Then
            t_y = Bounds.Top + Bounds.Height / 2
        End If

        ' The Xs subtracted here is added back in MoveTo, so the base receives about t_x - DX/2.
        MoveTo(CInt(t_x - Xs), CInt(t_y - Ys))


        RaiseEvent Dragged(Me)
        Viewport.Refresh()
    End Sub
    Public Sub release() Implements IDragable.release
        SetBounds()
        ' The new centre is the bounds centre snapped down to the grid, minus the offset recorded
        ' at grab time.
        _xs = Bounds.Left + Bounds.Width / 2 - ((Bounds.Left + Bounds.Width / 2) Mod marginStep) - midPoint.X
        _ys = Bounds.Top + Bounds.Height / 2 - ((Bounds.Top + Bounds.Height / 2) Mod marginStep) - midPoint.Y
        ' Dragging unit is cm
        With ServiceContainer.GetService(Of IViewController)()
            .Enabled = False
            _opening.xs(measurementUnit) = Xs
            _opening.ys(measurementUnit) = Ys
            .Enabled = True
            ' significant property changed → prevent calls on ASFrame.ViewForm.PropertyChanged in controllers
            Viewport.IsFrozen = True
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' A–D return grid-snapped corner points: for a rectangle centred at (x, y) they are its four
    ''' corners, and for a circle they are the points at 225°, 135°, 45° and 315°. For example, x =
    ''' 100, y = 50, DX = 30, DY = 20 gives A = (85, 40), which snaps to (80, 40).
    ''' </summary>
    Private ReadOnly Property A(ByVal x As Double, ByVal y As Double) As PointF
        Get
            Dim x1, y1 As Double
            If DY = 0 Then
                x1 = Math.Sin(225 / 360 * 2 * Math.PI) * DX / 2 + x
                y1 = Math.Cos(225 / 360 * 2 * Math.PI) * DX / 2 + y
            Else
                x1 = x - DX / 2
                y1 = y - DY / 2
            End If
            x1 = x1 - (x1 Mod marginStep)
            y1 = y1 - (y1 Mod marginStep)
            Return New PointF(x1, y1)
        End Get
    End Property
    Private ReadOnly Property B(ByVal x As Double, ByVal y As Double) As PointF
        Get
            Dim x1, y1 As Double
            If DY = 0 Then
                x1 = Math.Sin(135 / 360 * 2 * Math.PI) * DX / 2 + x
                y1 = Math.Cos(135 / 360 * 2 * Math.PI) * DX / 2 + y
            Else
                x1 = x + DX / 2
                y1 = y - DY / 2
            End If
            x1 = x1 - (x1 Mod marginStep)
            y1 = y1 - (y1 Mod marginStep)
            Return New PointF(x1, y1)
        End Get
    End Property
    Private ReadOnly Property C(ByVal x As Double, ByVal y As Double) As PointF
        Get
            Dim x1, y1 As Double
            If DY = 0 Then
                x1 = Math.Sin(45 / 360 * 2 * Math.PI) * DX / 2 + x
                y1 = Math.Cos(45 / 360 * 2 * Math.PI) * DX / 2 + y
            Else
                x1 = x + DX / 2
                y1 = y + DY / 2
            End If
            x1 = x1 - (x1 Mod marginStep)
            y1 = y1 - (y1 Mod marginStep)
            Return New PointF(x1, y1)
        End Get
    End Property
    Private ReadOnly Property D(ByVal x As Double, ByVal y As Double) As PointF
        Get
            Dim x1, y1 As Double
            If DY = 0 Then
                x1 = Math.Sin(315 / 360 * 2 * Math.PI) * DX / 2 + x
                y1 = Math.Cos(315 / 360 * 2 * Math.PI) * DX / 2 + y
            Else
                x1 = x - DX / 2
                y1 = y + DY / 2
            End If
            x1 = x1 - (x1 Mod marginStep)
            y1 = y1 - (y1 Mod marginStep)
            Return New PointF(x1, y1)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing while the viewport has no cover; switching highlighting off restores the
    ''' colours and line width set in the constructor.
    ''' </summary>
    Public Overloads Sub Highlight(highlight As Boolean)
        If MyBase.Viewport.Cover IsNot Nothing Then
            If highlight Then
                m_contour.FillColor = Color.Orange
                m_contour.LineColor = Color.Blue
                m_contour.LineWidth.Screen = 2
                m_innerShadow.FillColor = Color.Blue
                m_innerShadow.LineColor = Color.Blue
                Viewport?.Refresh()
            Else
                If Viewport?.Cover IsNot Nothing Then
                    m_contour.FillColor = Viewport.Cover.BackColor
                Else
                    m_contour.FillColor = Color.White
                End If
                m_contour.LineColor = Color.Black
                m_innerShadow.FillColor = Color.Black
                m_innerShadow.LineColor = Color.Black
                m_contour.LineWidth.Screen = 1
                Viewport?.Refresh()
            End If
        End If
    End Sub
End Class
