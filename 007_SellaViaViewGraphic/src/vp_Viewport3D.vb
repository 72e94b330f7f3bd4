''' <summary>
''' Extends the viewport to draw 3D points by rotating each one with the shared Rotation3D,
''' projecting it to 2D with Projection, then scaling and offsetting the result into screen
''' coordinates. The mouse handlers drive a trackball: MouseDown3D records the start on the
''' trackball and captures the mouse, MouseMove3D passes each left-drag position to Track and
''' redraws, and MouseUp3D releases capture. Down and move do nothing while ZoomWindow is set.
''' </summary>
Public Class vp_Viewport3D
    Inherits vp_Viewport

    Private _Projection As Projection

    Private _Rotation3D As Rotation3D

    Private _previousPosition2D As Point

    Private _previousPosition3D As Vector3D = New Vector3D(0, 0, 1)

    Public ReadOnly Property Rot3D() As Rotation3D
        Get
            Return _Rotation3D
        End Get
    End Property


    Public ReadOnly Property Projection() As Projection
        Get
            Return _Projection
        End Get
    End Property


#Region " Constructors "
    Public Sub New()
        '建立投影實體

        _Projection = New Projection
        _Rotation3D = New Rotation3D

        ' The projection parameters are set once here, and every later TransformPoint and MinMaxXY
        ' call projects with them.
        Call _Projection.prstc_pt(0, 0, 2.0E+6, 0, 0, 0)


    End Sub
#End Region

#Region " Overrides "
    Public Overrides Sub TransformPoint(ByVal TPoint As vp_Point)
        '以下實作將vp_Point轉換為3D的顯示點
        Dim X1 As Double = TPoint.X
        Dim Y1 As Double = TPoint.Y
        Dim Z1 As Double = TPoint.Z
        Dim X2, Y2 As Double

        ' Rotation and projection work on local copies, so TPoint's X, Y and Z stay unchanged and
        ' only XDraw and YDraw are written.
        _Rotation3D.Rot3D(X1, Y1, Z1)
        _Projection.prw2u_pt(X1, Y1, Z1, X2, Y2)

        TPoint.XDraw = m_P_help.X + X2 * m_GlobalScale
        ' Screen Y grows downward, so the projected Y is subtracted: with m_P_help.Y = 300, Y2 =
        ' 10 and a scale of 2, the draw Y is 280.
        TPoint.YDraw = m_P_help.Y - Y2 * m_GlobalScale

    End Sub

    Public Overrides Sub MinMaxXY(ByVal TPoint As vp_Point)
        '以下實作將vp_Point轉換為3D的顯示點
        Dim X1 As Double = TPoint.X
        Dim Y1 As Double = TPoint.Y
        Dim Z1 As Double = TPoint.Z
        Dim X2, Y2 As Double

        _Rotation3D.Rot3D(X1, Y1, Z1)
        _Projection.prw2u_pt(X1, Y1, Z1, X2, Y2)
        ' Extents are measured on the projected point, so the bounds follow the current rotation.
        MyBase.MinMaxXY(New vp_Point(X2, Y2))

    End Sub

    Public Sub MouseDown3D(ByVal sender As System.Object,
                           ByVal e As System.Windows.Forms.MouseEventArgs)
        If (Not ZoomWindow) Then
            ' memorize da position of da mouse and convert 2d-position to 3d-point
            _previousPosition2D.X = e.X
            _previousPosition2D.Y = e.Y
            _previousPosition3D = _Rotation3D.ProjectToTrackball(Cover.Width, Cover.Height, _previousPosition2D)

            ' capture mouse events
            Cover.Capture = True
        End If
    End Sub

    Public Sub MouseMove3D(ByVal sender As System.Object,
                           ByVal e As System.Windows.Forms.MouseEventArgs)

        If ((e.Button = MouseButtons.Left) And (Not ZoomWindow)) Then

            _Rotation3D.Track(New Point(e.X, e.Y), _previousPosition3D, Cover.Width, Cover.Height)
            Me.Refresh()

            ' memorize da position of da mouse
            _previousPosition2D.X = e.X
            _previousPosition2D.Y = e.Y
        End If

    End Sub

    Public Sub MouseUp3D(ByVal sender As System.Object,
                      ByVal e As System.Windows.Forms.MouseEventArgs)
        Cover.Capture = False
    End Sub
#End Region
End Class
