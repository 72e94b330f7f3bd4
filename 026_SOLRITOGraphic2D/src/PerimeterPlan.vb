' Draws the perimeter outlines supplied by an IPerimeterService as viewport lines, circles and
' arcs, coloured by perimeter ID. Init stores slab, column and unit case from the position and
' rebuilds the graphic through SetPerimeters; Modify rebuilds the same way. SetPerimeters clears
' all elements and calls SetPerimeter once per listed perimeter, skipping two IDs. insertPoint
' follows every Move and Drive so that MoveTo can turn an absolute target into a relative shift,
' and Clear puts it back at the origin. When built with event handling, a PropertyChanged handler
' is attached to the service and stays attached until Dispose is called.
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports SOLRITO.Project
Imports SOLRITO.Contracts
Imports ASFrame.Extensions

Public Class PerimeterPlan
    : Inherits SOLRITO.Graphic2D.AGraphicItem


    '----- Die Fundamentplatte um deren Umgebung es hier geht
    Private slab As Slab
    '----- Die im Slab enthaltene Stütze
    Private column As Column
    Private geoCase As Integer

    ''' <summary>
    ''' Resolved once in the constructor; every rebuild reads its perimeter list and nets from this
    ''' service.
    ''' </summary>
    Private perimeterService As IPerimeterService = Nothing


    ''' <summary>
    ''' Reference point that tracks the item's displacement; after Move(5, 3), a MoveTo(10, 10)
    ''' shifts by (5, 7).
    ''' </summary>
    Private insertPoint As vp_Point = New vp_Point()

    ''' <summary>
    ''' Remembered so that Dispose removes the handler only if the constructor actually added it.
    ''' </summary>
    Private m_withEventHandling As Boolean

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)

        MyBase.New(_Viewport, serviceContainer)

        m_withEventHandling = withEventHandling

        perimeterService = serviceContainer.GetService(Of IPerimeterService)()

        If (m_withEventHandling AndAlso perimeterService IsNot Nothing) Then

            ' The service object must also implement INotifyPropertyChanged, otherwise this CType
            ' throws InvalidCastException.
            AddHandler CType(perimeterService, INotifyPropertyChanged).PropertyChanged, AddressOf perimeterService_PropertyChanged

        End If

    End Sub

    ''' <summary>
    ''' The owner must call this to detach the handler; until then the service holds a reference to
    ''' this item.
    ''' </summary>
    Public Sub Dispose()

        If (m_withEventHandling AndAlso perimeterService IsNot Nothing) Then

            RemoveHandler CType(perimeterService, INotifyPropertyChanged).PropertyChanged, AddressOf perimeterService_PropertyChanged

        End If

    End Sub


    Public Overrides Sub Init(ByRef position As HDBPosition)

        slab = position.Geometry.Slab
        column = position.Geometry.Column
        geoCase = position.Common.UnitCase

        SetPerimeters()

    End Sub

    Public Overrides Sub InitPrinting(specification As String)


    End Sub

    Public Overrides Sub Modify(changedProperty As String)

        SetPerimeters()

    End Sub

    Public Sub perimeterService_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    End Sub

    Public Overrides Sub Clear()

        MyBase.Clear()

        ' Resetting here keeps insertPoint consistent with a fresh build, since SetPerimeters
        ' starts with Clear.
        insertPoint.X = 0
        insertPoint.Y = 0

    End Sub

    Private Sub SetPerimeters()

        Clear()

        For Each perimeter As IPerimeter In perimeterService.PerimeterList

            ' Every perimeter except those with ID "uSlab" or "tmp" is drawn.
            If perimeter.ID <> "uSlab" And perimeter.ID <> "tmp" Then
                SetPerimeter(perimeter.ID)
            End If

        Next

    End Sub

    Private Sub SetPerimeter(perimeterID As String)

        Dim PerimeterNet As IPerimeterLineArcs = Nothing
        If Not perimeterService(perimeterID) Is Nothing Then
            PerimeterNet = perimeterService(perimeterID).Net
        End If

        ' If the ID is unknown or its net is Nothing, nothing is added for this perimeter.
        If Not PerimeterNet Is Nothing Then

            For i As Integer = 0 To PerimeterNet.LineList.Count - 1

                Dim line As vp_Line = New vp_Line

                MyBase.Add(line)

                ' Each net coordinate is divided by 10, e.g. a start point (250, -100) becomes
                ' (25, -10), while radii below are read in Linear.cm.
                line.SetValue((PerimeterNet.LineList(i).StartPoint.X) / 10, (PerimeterNet.LineList(i).StartPoint.Y) / 10, (PerimeterNet.LineList(i).EndPoint.X) / 10,
                              (PerimeterNet.LineList(i).EndPoint.Y) / 10)
                ' IDs other than these three keep the element's default colour.
                Select Case perimeterID
                    Case "ucrit"
                        line.LineColor = Color.Blue
                    Case "ua"
                        line.LineColor = Color.Green
                    Case "uGTS"
                        line.LineColor = Color.Red
                End Select

            Next

            For i As Integer = 0 To PerimeterNet.ArcList.Count - 1

                ' A span of 360 degrees within 0.0001 is drawn as a full circle: start 0 and end
                ' 360 gives a circle, start 0 and end 180 gives an arc.
                If Math.Abs(PerimeterNet.ArcList(i).EndAngle(Degree.DEG) - PerimeterNet.ArcList(i).StartAngle(Degree.DEG) - 360) < 0.0001 Then

                    Dim circle As vp_Circle = New vp_Circle

                    MyBase.Add(circle)
                    circle.SetValue(PerimeterNet.ArcList(i).MPoint.X / 10, PerimeterNet.ArcList(i).MPoint.Y / 10, PerimeterNet.ArcList(i).Radius(Linear.cm))
                    ' Only the outline is shown, so items underneath stay visible.
                    circle.FillColor = Color.Transparent
                    Select Case perimeterID
                        Case "ucrit"
                            circle.LineColor = Color.Blue
                        Case "ua"
                            circle.LineColor = Color.Green
                        Case "uGTS"
                            circle.LineColor = Color.Red
                    End Select

                Else

                    Dim arc As vp_Arc = New vp_Arc

                    MyBase.Add(arc)
                    arc.SetValue(PerimeterNet.ArcList(i).MPoint.X / 10, PerimeterNet.ArcList(i).MPoint.Y / 10, PerimeterNet.ArcList(i).Radius(Linear.cm), PerimeterNet.ArcList(i).StartAngle(Degree.DEG), PerimeterNet.ArcList(i).EndAngle(Degree.DEG))
                    Select Case perimeterID
                        Case "ucrit"
                            arc.LineColor = Color.Blue
                        Case "ua"
                            arc.LineColor = Color.Green
                        Case "uGTS"
                            arc.LineColor = Color.Red
                    End Select

                End If

            Next

        End If

    End Sub

    Public Overrides Sub Move(dx As Double, dy As Double)

        MyBase.Move(dx, dy)

        insertPoint.X = insertPoint.X + dx
        insertPoint.Y = insertPoint.Y + dy

    End Sub

    Public Overrides Sub MoveTo(x As Double, y As Double)

        ' Converts the absolute target into an offset from insertPoint, so Move updates both the
        ' elements and the reference point.
        Me.Move(x - insertPoint.X, y - insertPoint.Y)

    End Sub

    Public Overrides Sub Drive(DrivePoint As vp_Point, Angle As Double)

        MyBase.Drive(DrivePoint, Angle)

        ' Turns insertPoint by the same angle about DrivePoint, keeping later MoveTo calls in step
        ' with the rotated elements.
        SellaVia.ViewGraphic.Geo.DrivePoint_DEG(insertPoint, DrivePoint, Angle)

    End Sub

    ''' <summary>
    ''' Returns the default, all-zero RectangleF when the service has no perimeter with this ID.
    ''' </summary>
    Public Function GetPerimeterBounds(perimeter As String) As RectangleF

        If Not perimeterService(perimeter) Is Nothing Then

            GetPerimeterBounds = perimeterService(perimeter).Net.Bounds

        End If

    End Function



    Public Overrides Sub DXF()

        ' ----- Layer umsetzen
        Dim DXFLayerOld As String = Viewport.DXFLayer
        ' The base output goes to the perimeter layer, and the previous layer is restored
        ' afterwards so other items are unaffected.
        Viewport.DXFLayer = Graphic2D.DXFLayer_Perimeter


        MyBase.DXF()


        ' ----- Layer wieder zurücksetzen
        Viewport.DXFLayer = DXFLayerOld

    End Sub

End Class
