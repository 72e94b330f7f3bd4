' Draws an x/y axis symbol as two arrows with text labels at their start points, grouped as one
' part picture. The four parts are created with the viewport in the constructor but are added to
' the group only by SetValues. SetValues also positions them and then places the whole symbol with
' MoveTo.
Imports SellaVia

Public Class vp_CoordinateSystem
    Inherits ViewGraphic.vp_PartPicture


    Private xCoord As ViewGraphic.vp_PolygonArrow
    Private yCoord As ViewGraphic.vp_PolygonArrow

    Private xCoordText As ViewGraphic.vp_Text
    Private yCoordText As ViewGraphic.vp_Text

    Public Overrides Sub Clear()
        MyBase.Clear()
    End Sub

    Public Sub New(viewport As ViewGraphic.vp_Viewport)
        Me.Viewport = viewport
        xCoord = New ViewGraphic.vp_PolygonArrow(viewport)
        yCoord = New ViewGraphic.vp_PolygonArrow(viewport)

        xCoordText = New ViewGraphic.vp_Text(viewport)
        yCoordText = New ViewGraphic.vp_Text(viewport)
    End Sub

    Public ReadOnly Property ArrowX() As ViewGraphic.vp_PolygonArrow
        Get
            Return xCoord
        End Get
    End Property

    Public ReadOnly Property ArrowY() As ViewGraphic.vp_PolygonArrow
        Get
            Return yCoord
        End Get
    End Property

    Public Overloads Sub SetValues(x0 As[Double], y0 As[Double], length As[Double])

        Add(xCoord)
        Add(yCoord)
        Add(xCoordText)
        Add(yCoordText)

        xCoord.SetValue(length, 0.0, length, 180.0)
        ' Both arrows are offset by half the x arrow's shank width, the x arrow to the left and
        ' the y arrow downward.
        xCoord.Move(-xCoord.ShankWidth / 2, 0)
        yCoord.SetValue(0.0, length, length, 270.0)
        yCoord.Move(0.0, -xCoord.ShankWidth / 2)

        xCoordText.SetValue(xCoord.StartPoint.X, xCoord.StartPoint.Y, "x")
        yCoordText.SetValue(yCoord.StartPoint.X, yCoord.StartPoint.Y, "y")

        MoveTo(x0, y0)
    End Sub

    Public Overloads Overrides Sub MoveTo(x As[Double], y As[Double])
        ' Translates relative to the x arrow's current end point, so after the move that end point
        ' sits at (x - ShankWidth / 2, y).
        MyBase.Move(x - xCoord.EndPoint.X - xCoord.ShankWidth / 2, y - xCoord.EndPoint.Y)
    End Sub
End Class
