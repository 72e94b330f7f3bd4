' Draws a wall support in plan as a light grey rectangle centred on the origin, as wide as the
' support thickness in centimetres and as tall as the slab width, with a separate line along each
' edge. Init clears all shapes and stores the position, and InitWall then creates any shape that
' is missing and resets all coordinates. Modify and InitPrinting only call InitWall, so they reuse
' the existing shapes and depend on Init having set the position first. The top and bottom edges
' are dashed for a trapezoidal slab and solid otherwise.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Namespace HDBS
    Public Class WallPlan
        Inherits AGraphicItemHDBS
        Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
            MyBase.New(_Viewport, serviceContainer)
        End Sub
        Private pos As IPositionHDBS = Nothing
        Private rectangle As vp_Rectangle = Nothing
        Private leftLine As vp_Line
        Private rightLine As vp_Line
        Private topLine As vp_Line
        Private bottomLine As vp_Line
        ''' <summary>
        ''' The unit in which the support thickness is read, which fixes the rectangle's horizontal
        ''' extent.
        ''' </summary>
        Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm
        Public Overrides Sub Init(ByRef position As IPositionHDBS)
            ' Clearing first drops the old shapes, so InitWall creates fresh ones for the new
            ' position.
            Clear()
            pos = position
            Call InitWall()
        End Sub
        Public Overrides Sub InitPrinting(specification As String)
            Call InitWall()
        End Sub


        Public Overrides Sub Modify(changedProperty As String)

            Call InitWall()

        End Sub
        Private Sub InitWall()
            Dim support As Contracts.HDBS.ISupport = pos.Geometry.Support
            Dim slab As Contracts.HDBS.ISlab = pos.Geometry.Slab
            Dim slabwidth As Double = SlabHelper.GetSlabWidth(ServiceContainer, pos)
            If rectangle Is Nothing Then
                rectangle = New vp_Rectangle
                rectangle.FillColor = Color.LightGray
                rectangle.LineColor = Color.LightGray
                Me.Add(rectangle)
            End If
            ' The rectangle is centred on the origin. For example, a thickness of 30 and a slab
            ' width of 200 give corners at (-15, 100) and (15, -100).
            rectangle.SetValue(-support.T.Value(measurementUnit) / 2, slabwidth / 2, support.T.Value(measurementUnit) / 2, -slabwidth / 2)

            If leftLine Is Nothing Then
                leftLine = New vp_Line
                Me.Add(leftLine)
            End If
            ' The edge lines are taken from the rectangle's reported Bounds after SetValue, so
            ' they follow the rectangle.
            leftLine.SetValue(rectangle.Bounds.X, rectangle.Bounds.Y, rectangle.Bounds.X, rectangle.Bounds.Y + rectangle.Bounds.Height())

            If topLine Is Nothing Then
                topLine = New vp_Line
                Me.Add(topLine)
            End If
            topLine.SetValue(rectangle.Bounds.X, rectangle.Bounds.Y + rectangle.Bounds.Height(), rectangle.Bounds.X + rectangle.Bounds.Width(), rectangle.Bounds.Y + rectangle.Bounds.Height())
            If pos.Geometry.Slab.SlabWidthOption.Equals(ESlabWidthOption.Trapez) Then
                ' The dash pattern {5, 5} alternates equal drawn and blank segments. An empty
                ' array restores a solid line when the slab option changes back.
                topLine.LineDashPattern = New Single() {5, 5}
            Else
                topLine.LineDashPattern = New Single() {}
            End If

            If rightLine Is Nothing Then
                rightLine = New vp_Line
                Me.Add(rightLine)
            End If
            rightLine.SetValue(rectangle.Bounds.X + rectangle.Bounds.Width(), rectangle.Bounds.Y + rectangle.Bounds.Height(), rectangle.Bounds.X + rectangle.Bounds.Width(), rectangle.Bounds.Y)

            If bottomLine Is Nothing Then
                bottomLine = New vp_Line
                Me.Add(bottomLine)
            End If
            bottomLine.SetValue(rectangle.Bounds.X + rectangle.Bounds.Width(), rectangle.Bounds.Y, rectangle.Bounds.X, rectangle.Bounds.Y)
            If pos.Geometry.Slab.SlabWidthOption.Equals(ESlabWidthOption.Trapez) Then
                bottomLine.LineDashPattern = New Single() {5, 5}
            Else
                bottomLine.LineDashPattern = New Single() {}
            End If
        End Sub
        Public Overrides Sub Clear()

            MyBase.Clear()
            ' Setting the fields to Nothing makes the next InitWall create and add new shapes,
            ' instead of updating shapes that have been removed.
            rectangle = Nothing
            leftLine = Nothing
            rightLine = Nothing
            topLine = Nothing
            bottomLine = Nothing
        End Sub
    End Class
End Namespace
