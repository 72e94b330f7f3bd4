Imports System.IO
Imports SellaVia.ViewGraphic
Imports Xunit

Public Class ViewGraphicTests

    ''' <summary>
    ''' Builds a picture on a fresh viewport that draws into the given bitmap, with a white
    ''' background, so every test starts from the same empty state.
    ''' </summary>
    Private Shared Function NewPicture(bitmap As Drawing.Bitmap) As vp_Picture
        Dim viewport As New vp_Viewport
        viewport.SetPictureControls(bitmap)
        Return New vp_Picture(viewport) With {.BackColor = Drawing.Color.White}
    End Function

    <Fact>
    Public Sub DrawingIsRenderedToTheBitmap()
        ' The 200 by 100 bitmap has the same 2:1 proportion as the 10 by 5 rectangle below.
        Dim bitmap As New Drawing.Bitmap(200, 100)
        Dim picture As vp_Picture = NewPicture(bitmap)
        Dim rectangle As New vp_RectangleP(picture.Viewport)
        picture.Add(rectangle)
        rectangle.SetValue(0, 0, 10, 5)
        rectangle.FillColor = Drawing.Color.Red

        ' The 10-pixel margin is set before Reset and Size. Pixel (3,3) lies inside that margin
        ' and must keep the white background, while pixel (100,50), the bitmap's centre, must fall
        ' inside the filled rectangle.
        picture.Viewport.SetMargin(10, 10)
        picture.Reset()
        picture.Viewport.Size(0, 0, 200, 100, True)

        Dim bitmapFile As String = Path.Combine(Path.GetTempPath(), "viewgraphic.png")
        ' The bitmap is written as a PNG and loaded again, so the asserts check the saved image
        ' rather than the in-memory bitmap.
        bitmap.Save(bitmapFile, Drawing.Imaging.ImageFormat.Png)
        Using readBack As New Drawing.Bitmap(bitmapFile)
            Assert.Equal(Drawing.Color.Red.ToArgb, readBack.GetPixel(100, 50).ToArgb)
            Assert.Equal(Drawing.Color.White.ToArgb, readBack.GetPixel(3, 3).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub DXFExportWritesTablesBeforeEntitiesAndTheArcAtItsHeight()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim line As New vp_Line(picture.Viewport)
        picture.Add(line)
        line.SetValue(0, 0, 10, 5)
        Dim arc As New vp_Arc(picture.Viewport)
        picture.Add(arc)
        arc.SetValue(1, 2, 3, 4, 0, 90)
        picture.Reset()

        Dim dxfFile As String = Path.GetTempFileName()
        picture.DXF(dxfFile)
        ' Each line is trimmed so that padded group codes such as "  10" compare equal to "10".
        Dim lines As List(Of String) = File.ReadAllLines(dxfFile).Select(Function(l) l.Trim).ToList
        File.Delete(dxfFile)

        ' The tables section has to come before the entities section.
        Assert.True(lines.IndexOf("TABLES") < lines.IndexOf("ENTITIES"))
        Assert.Contains(picture.Viewport.DXFLayer, lines.Skip(lines.IndexOf("LAYER")))
        ' The five lines after the LINE marker are skipped so that reading starts at group code
        ' 10. The line must run from (0,0,0) to (10,5).
        Assert.Equal({"10", "0.0", "20", "0.0", "30", "0.0", "11", "10.0", "21", "5.0"}, lines.Skip(lines.IndexOf("LINE") + 5).Take(10))
        ' Centre x, y and height z, radius, start and end angle.
        Assert.Equal({"10", "1.0", "20", "2.0", "30", "3.0", "40", "4.0", "50", "0.0", "51", "90.0"}, lines.Skip(lines.IndexOf("ARC") + 5).Take(12))
        Assert.Equal("EOF", lines.Last)
    End Sub

    <Fact>
    Public Sub ArcExtentsTakeTheQuadrantPointsOnTheArcOnly()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim arc As New vp_Arc(picture.Viewport)
        picture.Add(arc)
        ' Centre (0,0) at height 0, radius 2, running from 10 to 260 degrees.
        arc.SetValue(0, 0, 0, 2, 10, 260)
        picture.Reset()

        ' 90 and 180 degrees lie on the arc, 0 and 270 do not.
        Assert.Equal(2, picture.Viewport.Max.Y, 3)
        Assert.Equal(-2, picture.Viewport.Min.X, 3)
        ' The largest x comes from the start point at 10 degrees, since 0 degrees is not on the
        ' arc; PI/18 is 10 degrees, which gives 2·cos 10° ≈ 1.970.
        Assert.Equal(2 * System.Math.Cos(System.Math.PI / 18), picture.Viewport.Max.X, 3)
        ' The smallest y comes from the end point at 260 degrees: sin 260° = -sin 80°, which gives
        ' ≈ -1.970, because 270 degrees is not on the arc.
        Assert.Equal(-2 * System.Math.Sin(System.Math.PI * 80 / 180), picture.Viewport.Min.Y, 3)
    End Sub

    <Fact>
    Public Sub TrapezoidalLoadSetAgainKeepsFourCornersAndLabelsAtTheNewOrdinates()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim load As New vp_TrapezoidalLoad(picture.Viewport)
        picture.Add(load)
        load.SetValue(0, 0, 12, 4, 0, "l", "r", 2, 4)
        ' Setting the same load again with its two values swapped has to replace the earlier
        ' outline and labels, not add to them. There is still one polygon with four corners, and
        ' the labels sit at the new ordinates 4 and 2.
        load.SetValue(0, 0, 12, 4, 0, "l", "r", 4, 2)

        Dim outline As vp_Polygon = load.List.OfType(Of vp_Polygon).Single
        Assert.Equal(4, outline.Count)
        Dim labels As List(Of vp_Text) = load.List.OfType(Of vp_Text).ToList
        Assert.Equal(4, labels(0).InsertPoint.Y, 6)
        Assert.Equal(2, labels(1).InsertPoint.Y, 6)
    End Sub

    <Fact>
    Public Sub TrapezoidalLoadWithBothValuesZeroPutsNoNaNCoordinateIntoTheDrawing()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim load As New vp_TrapezoidalLoad(picture.Viewport)
        picture.Add(load)
        ' Both end values are zero. Every polygon corner, ordinate end point and label point is
        ' collected and checked for NaN.
        load.SetValue(0, 0, 12, 4, 0, "l", "r", 0, 0)

        Dim points As New List(Of vp_Point)
        For Each outline As vp_Polygon In load.List.OfType(Of vp_Polygon)
            For i As Integer = 0 To outline.Count - 1
                points.Add(outline(i))
            Next
        Next
        For Each ordinate As vp_Line In load.List.OfType(Of vp_Line)
            points.Add(ordinate.StartPoint)
            points.Add(ordinate.EndPoint)
        Next
        points.AddRange(load.List.OfType(Of vp_Text).Select(Function(t) t.InsertPoint))
        Assert.DoesNotContain(points, Function(p) Double.IsNaN(p.X) OrElse Double.IsNaN(p.Y))
    End Sub

    <Fact>
    Public Sub TextBuiltWithTheViewportTakesEachFontSizeStepOnce()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim text As New vp_Text(picture.Viewport)
        text.Font = New Drawing.Font("Arial", 8)

        ' One step takes the 8-point font to 9. A text built with the viewport must take the step
        ' once, not twice.
        picture.Viewport.SetFontSize(1)

        ' The 9.0! literal is a Single, matching the type of Font.Size.
        Assert.Equal(9.0!, text.Font.Size)
    End Sub

    <Fact>
    Public Sub LineLoadLabelFollowsTheFontSizeAfterTheLoadIsSetAgain()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim load As New vp_LineLoad(picture.Viewport)
        picture.Add(load)
        load.SetValue(0, 0, 12, 4, 0, "q", 2, 1)
        ' After the second SetValue, the rebuilt label must still follow the viewport's current
        ' font size.
        load.SetValue(0, 0, 12, 4, 0, "q", 3, 1)

        picture.Viewport.SetFontSize(1)

        Assert.Equal(picture.Viewport.CurrentFontSize, load.List.OfType(Of vp_Text).Single.Font.Size)
    End Sub

    <Fact>
    Public Sub TextDrawnOnceCanBeCloned()
        Dim bitmap As New Drawing.Bitmap(200, 100)
        Dim picture As vp_Picture = NewPicture(bitmap)
        Dim text As New vp_Text(picture.Viewport)
        picture.Add(text)
        text.SetValue(1, 1, "label")
        picture.Viewport.SetMargin(10, 10)
        picture.Reset()
        picture.Viewport.Size(0, 0, 200, 100, True)

        ' The clone is made after the text has been drawn once through Reset and Size.
        Dim copy As vp_Text = DirectCast(text.Clone(), vp_Text)

        Assert.Equal("label", copy.Text)
        Assert.Equal(1, copy.InsertPoint.X, 6)
    End Sub

    <Fact>
    Public Sub QuarterArcMirroredAboutAHorizontalAxisStaysAQuarterInTheDXF()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        Dim arc As New vp_Arc(picture.Viewport)
        picture.Add(arc)
        arc.SetValue(0, 0, 0, 2, 0, 90)
        ' Mirroring about (0,0) with angle 0 flips the arc about the horizontal axis.
        arc.Mirror(New vp_Point(0, 0), 0)
        picture.Reset()

        Dim dxfFile As String = Path.GetTempFileName()
        picture.DXF(dxfFile)
        Dim lines As List(Of String) = File.ReadAllLines(dxfFile).Select(Function(l) l.Trim).ToList
        File.Delete(dxfFile)

        ' The mirrored arc runs from 270 to 360 degrees, written as -90 to 0.
        Dim angles As List(Of String) = lines.Skip(lines.IndexOf("ARC") + 13).Take(4).ToList
        Assert.Equal({"50", "-90.0", "51", "0.0"}, angles)
    End Sub

    <Fact>
    Public Sub PointLoadWithUnitShowsTextBothNumbersAndUnit()
        Dim picture As vp_Picture = NewPicture(New Drawing.Bitmap(10, 10))
        ' With TextAndNumber, the load's text shows its name, its numbers and the unit.
        picture.Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.TextAndNumber
        Dim load As New vp_PointLoad(picture.Viewport)
        picture.Add(load)
        ' The unit is "kN", the name is "F" and the values are 3 and 2. These give "F = 3 / 2 kN".
        load.SetValue("kN", 0, 0, 10, 90, "F", 3, 2)

        Assert.Equal("F = 3 / 2 kN", load.Text.Text)
    End Sub

End Class
