' Draws one reinforcement bar in plan as a rotated rectangle filled with a gray gradient at a
' given transparency. The constructor sizes the rectangle from the bar's length and diameter,
' rotates it to the bar's direction and moves it to the insertion point plus an offset, with every
' bar coordinate divided by 10. Draw fills the gradient and then lets the base class draw on top;
' Alpa changes the colors and transparency used by later draws.
Imports System.Drawing.Drawing2D
Imports System.Windows.Media.Media3D
Imports Vector3D = System.Windows.Media.Media3D.Vector3D
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.ViewGraphic

Public Class ReinforcementBarPlan
    Inherits vp_PartPicture

    Private contur As vp_Rectangle
    Private Color1 As Color
    Private Color2 As Color
    Private _alpha As Integer

    Public Sub New(bar As IReinforcementBar, alpha As Integer, viewPort As vp_Viewport, offSet As PointF)

        Me.Viewport = viewPort

        Color1 = Color.FromArgb(alpha, Color.Gray)
        Color2 = Color.FromArgb(alpha, Color.LightGray)

        contur = New vp_Rectangle
        contur.LineColor = Color.FromArgb(alpha, Color.Gray)
        contur.Transparent = CByte(alpha)
        contur.Visible = False
        Me.Add(contur)
        ' The rectangle starts at the origin along X and is centered on the X axis: a bar of
        ' length 5000 and diameter 12 spans 0 to 500 in X and -0.6 to 0.6 in Y.
        contur.SetValue(0, -bar.Diameter / 20, bar.Length / 10, bar.Diameter / 20)

        ' AngleBetween gives an unsigned angle from 0 to 180 degrees, so the sign is flipped for
        ' directions pointing toward negative Y.
        Dim angle = Vector3D.AngleBetween(bar.Direction, New Vector3D(1, 0, 0))
        If bar.Direction.Y < 0 Then angle = -angle
        contur.Drive(New vp_Point(), angle)
        contur.Visible = True
        contur.Move(bar.InsertionPoint.X / 10 + offSet.X, bar.InsertionPoint.Y / 10 + offSet.Y)
        SetBounds()

    End Sub

    ''' <summary>
    ''' Updates the stored colors and transparency only; the caller refreshes the viewport.
    ''' </summary>
    Public Property Alpa As Integer
        Set(value As Integer)
            _alpha = value
            Color1 = Color.FromArgb(_alpha, Color.Gray)
            Color2 = Color.FromArgb(_alpha, Color.LightGray)
            contur.Transparent = CByte(_alpha)
        End Set
        Get
            Return _alpha
        End Get
    End Property

    Private Overloads Sub DrawBrush(ByVal g As Graphics, ByVal poly As vp_Polygon, Color1 As Color, Color2 As Color)

        Dim points((poly.Count - 1)) As PointF

        ' Only polygons with at least three points are filled.
        If points.GetUpperBound(0) > 1 Then
            For i As Integer = 0 To points.GetUpperBound(0)
                Viewport.TransformPoint(poly.Point(i))
                points(i) = New PointF(poly.Point(i).XDraw, poly.Point(i).YDraw)
            Next

            ' Each coordinate reduces to the midpoint of the first and last point, for example
            ' XDraw 10 and 30 give 20. With TileFlipX the gradient runs from Gray to LightGray
            ' over that distance and mirrors back beyond it.
            Dim end_point = New PointF(poly.Point(0).XDraw * (1 + ((poly.Point(poly.Count - 1).XDraw / poly.Point(0).XDraw) - 1) / 2), poly.Point(0).YDraw * (1 + ((poly.Point(poly.Count - 1).YDraw / poly.Point(0).YDraw) - 1) / 2))

            Using myLinGrBrush As New LinearGradientBrush(New PointF(poly.Point(0).XDraw, poly.Point(0).YDraw), end_point, Color1, Color2)
                myLinGrBrush.WrapMode = WrapMode.TileFlipX

                g.FillPolygon(myLinGrBrush, points)
            End Using

        End If

    End Sub

    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)

        ' The fill runs first so that what the base class draws lies on top of it.
        DrawBrush(objG, contur, Color1, Color2)

        MyBase.Draw(objG)

    End Sub

End Class
