' Builds the 3D line pictures for structural loads: a strip or moment along one segment, a
' distributed load on a closed outline, and a point load with a label. Each class is a
' vp_PartPicture, and its SetValue clears the child list and rebuilds it from vp_Polygon, vp_Line,
' ArrowHead and vp_Text primitives. The primitives rise from z = 0 to a height scaled by |load /
' maxLoadValue|. LineLoad and DistributedLoad reuse LineloadBase3D for the segment geometry, with
' DistributedLoad making one per edge. Colour and cLineWith live on the parent and are pushed to
' the existing children through reflection whenever they change, and the parent's DXFLayer is
' copied to every child at the end of a build.
Imports SellaVia
Imports SellaVia.Math
Imports SellaVia.Windows
<Serializable()>
Public Class LineloadBase3D
    Inherits vp_PartPicture

    ''' <summary>
    ''' Stored unconverted. The getter returns it through Viewport.ConvertColor, while the children
    ''' built in SetValue are handed this raw value.
    ''' </summary>
    Private mLineColor As Color = Color.Green
    ''' <summary>
    ''' 繪圖色彩
    ''' </summary>
    Public Property LineColor() As Color
        Get
            Return Viewport.ConvertColor(mLineColor)
        End Get
        Set(ByVal value As Color)
            ' The early return skips the reflection walk over the children when the colour has not
            ' changed.
            If Me.mLineColor = value Then Return
            Me.mLineColor = value
            '設定子物件的顏色
            For i As Integer = 0 To Me.List.Count - 1
                ' Children are matched by property name, so a child type without a LineColor
                ' property is skipped without error.
                Dim mPI As Reflection.PropertyInfo = Me.List(i).GetType.GetProperty("LineColor")
                If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineColor, Nothing)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Kept by reference. The same instance is assigned to the polygon and lines built in SetValue,
    ''' and SetLineWidth changes it in place before pushing it again.
    ''' </summary>
    Private mLineWidth As New cLineWith
    ''' <summary>
    ''' 線寬設定
    ''' </summary>
    Public Property LineWidth() As cLineWith
        Get
            Return Me.mLineWidth
        End Get
        Set(ByVal value As cLineWith)
            ' This is a reference comparison. Assigning the same instance again does nothing even
            ' if its Screen or Printer values were changed in the meantime, so use SetLineWidth
            ' for that.
            If Me.mLineWidth Is value Then Return
            Me.mLineWidth = value
            Me.SetLineWidthSubObjects()
        End Set
    End Property
    ''' <summary>
    ''' Edits the current cLineWith instead of replacing it, so anything already holding this
    ''' instance sees the new Screen and Printer values. It is then pushed to every child that
    ''' exposes LineWidth.
    ''' </summary>
    Public Sub SetLineWidth(ScreenWidth As Single, PrinterWidth As Single)
        Me.mLineWidth.Screen = ScreenWidth
        Me.mLineWidth.Printer = PrinterWidth
        Me.SetLineWidthSubObjects()
    End Sub
    Private Sub SetLineWidthSubObjects()
        '設定子物件的線寬
        For i As Integer = 0 To Me.List.Count - 1
            Dim mPI As Reflection.PropertyInfo = Me.List(i).GetType.GetProperty("LineWidth")
            If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineWidth, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' 設定 Line 的值
    ''' </summary>
    ''' <param name="startPoint"></param>
    ''' <param name="endPoint"></param>
    ''' <param name="height"></param>
    ''' <remarks></remarks>
    Friend Overridable Overloads Sub SetValue(q As Double, ByVal startPoint As PointF, ByVal endPoint As PointF,
                                  ByVal height As Double)
        ' This overload always draws arrowheads at both ends.
        Me.SetValue(q, startPoint, endPoint, height, True, True)
    End Sub
    ''' <summary>
    ''' 設定 Line 的值
    ''' </summary>
    ''' <param name="startPoint"></param>
    ''' <param name="endPoint"></param>
    ''' <param name="height"></param>
    ''' <param name="ArrowHeadAtStart"></param>
    ''' <param name="ArrowHeadAtEnd"></param>
    ''' <remarks></remarks>
    Friend Overridable Overloads Sub SetValue(q As Double, ByVal startPoint As PointF, ByVal endPoint As PointF,
                                  ByVal height As Double, ArrowHeadAtStart As Boolean, ArrowHeadAtEnd As Boolean)
        '已有舊資料先清除
        Me.Clear()

        ' The face is a vertical rectangle standing on the segment. Corners 0 and 1 lie at z = 0
        ' under the start and end points, and corners 2 and 3 lie at z = height in reverse order,
        ' so the outline runs around the rectangle.
        Dim plg As New vp_Polygon
        Me.Add(plg)
        plg.CreatePoints(4)
        plg.SetPoint(0, startPoint.X, startPoint.Y, 0)
        plg.SetPoint(1, endPoint.X, endPoint.Y, 0)
        plg.SetPoint(2, endPoint.X, endPoint.Y, height)
        plg.SetPoint(3, startPoint.X, startPoint.Y, height)
        plg.LineColor = Me.mLineColor
        plg.LineWidth = Me.mLineWidth

        'n = 2 + At less one line
        Dim n As Integer = System.Math.Max(System.Math.Round(System.Math.Sqrt((endPoint.X - startPoint.X) ^ 2 +
                                              (endPoint.Y - startPoint.Y) ^ 2) / 0.2) - 1, 0)
        ' n is the number of interior vertical lines, about one per 0.2 of segment length. A
        ' segment of length 1.0 gives Round(5 - 1) = 4, so r = 0.2 and the lines stand at 20%,
        ' 40%, 60% and 80% of the way. A segment of 0.3 or less gives n = 0 and no interior lines.
        Dim r As Single = 1 / (n + 1)
        Dim x As Single
        For i As Integer = 1 To n
            x = r * i
            ' Each interior line runs straight up from z = 0 to z = height at fraction x along the
            ' segment.
            Dim curLine As New vp_Line
            Me.Add(curLine)
            curLine.LineColor = Me.mLineColor
            curLine.LineWidth = Me.mLineWidth
            curLine.SetValue(startPoint.X + x * (endPoint.X - startPoint.X), startPoint.Y + x * (endPoint.Y - startPoint.Y), 0,
                             startPoint.X + x * (endPoint.X - startPoint.X), startPoint.Y + x * (endPoint.Y - startPoint.Y), height)
        Next
        '般號距離
        Dim arrowL As Double = 0.15 * height
        '角度
        Dim angle As Double = System.Math.Atan2((endPoint.Y - startPoint.Y), (endPoint.X - startPoint.X)) * 180 / System.Math.PI
        ' arrowL scales with the height passed in: height 2 gives 0.3, so the call receives 0.15
        ' and 0.3. angle is the segment direction in degrees from Atan2, for example 90 for a
        ' segment from (0,0) to (0,1). Both ends use this same angle.
        If ArrowHeadAtStart Then
            Dim ah As New ArrowHead
            Me.Add(ah)
            ah.LineColor = Me.mLineColor
            ah.SetValue(New vp_Point(startPoint.X, startPoint.Y, 0), arrowL / 2, arrowL, 0, 0, angle)
        End If
        If ArrowHeadAtEnd Then
            Dim ah As New ArrowHead
            Me.Add(ah)
            ah.LineColor = Me.mLineColor
            ah.SetValue(New vp_Point(endPoint.X, endPoint.Y, 0), arrowL / 2, arrowL, 0, 0, angle)
        End If

        ' Runs after every child is added, so each primitive, arrowheads included, gets the
        ' parent's layer. It is skipped when no layer name is set.
        If Me.DXFLayer.Length > 0 Then
            For i As Integer = 0 To Me.List.Count - 1
                Me.List(i).DXFLayer = Me.DXFLayer
            Next
        End If
    End Sub

    ''' <summary>
    ''' 力矩
    ''' </summary>
    ''' <param name="startPoint"></param>
    ''' <param name="endPoint"></param>
    ''' <param name="height"></param>
    ''' <remarks></remarks>
    Friend Overridable Overloads Sub SetValueMoment(m As Double, ByVal startPoint As PointF, ByVal endPoint As PointF,
                                  ByVal height As Double)
        ' Unlike SetValue, this method does not call Clear, so a second call adds a second drawing
        ' on top of the first; LineLoad.SetValue clears before calling it. lLength and aTheta (in
        ' degrees) describe the segment so the picture can be built along +X first.
        Dim lLength As Double = System.Math.Sqrt((endPoint.X - startPoint.X) ^ 2 + (endPoint.Y - startPoint.Y) ^ 2)
        Dim aTheta As Double = System.Math.Atan2((endPoint.Y - startPoint.Y), (endPoint.X - startPoint.X)) * 180 / System.Math.PI

        Dim plg As New vp_Polygon
        Me.Add(plg)
        plg.CreatePoints(4)
        plg.SetPoint(0, startPoint.X, startPoint.Y, 0)
        ' The rectangle is laid out along +X from the start point with the segment's length, not
        ' toward endPoint. The DriveXYZ call below applies aTheta about corner 0.
        plg.SetPoint(1, startPoint.X + lLength, startPoint.Y, 0)
        plg.SetPoint(2, startPoint.X + lLength, startPoint.Y, height)
        plg.SetPoint(3, startPoint.X, startPoint.Y, height)
        plg.LineColor = Me.mLineColor
        plg.LineWidth = Me.mLineWidth
        plg.DriveXYZ(plg.Point(0), 0, 0, aTheta)

        'n = 2 + At less one line
        Dim arrowL As Double = 0.25 * height

        ' The assignment converts to Integer by rounding to the nearest value, with ties going to
        ' even. lLength 1.0 gives n = 4 and x = 0.2, so arrowhead pairs sit 0.2, 0.4, 0.6 and 0.8
        ' along +X before the turn.
        Dim n As Integer = System.Math.Max(lLength / 0.2 - 1, 0)
        Dim r As Single = 1 / (n + 1)
        Dim x As Single = lLength / (n + 1)

        ' The sign of m picks the arrowhead direction: -90 for zero or positive m, +90 for
        ' negative m.
        Dim directMoment As Double = -90
        If m < 0 Then directMoment *= -1
        For i As Integer = 1 To n
            Dim ah As New ArrowHead
            Me.Add(ah)
            ah.LineColor = Me.mLineColor
            ah.SetValue(New vp_Point(startPoint.X + i * x, startPoint.Y),
                        arrowL / 2, arrowL, 0, directMoment, 0)

            ' The clone is shifted by arrowL along X, toward +X for zero or positive m and toward
            ' -X for negative m, so each station shows two arrowheads one behind the other.
            Dim ah1 As ArrowHead = ah.Clone
            Me.Add(ah1)
            If m < 0 Then
                ah1.Move(-arrowL, 0)
            Else
                ah1.Move(arrowL, 0)
            End If

            ' The arrowheads are built on the unturned +X layout and then turned by the same
            ' aTheta about plg.Point(0), so they follow the polygon.
            ah.DriveXYZ(plg.Point(0), 0, 0, aTheta)
            ah1.DriveXYZ(plg.Point(0), 0, 0, aTheta)
        Next
        If Me.DXFLayer.Length > 0 Then
            For i As Integer = 0 To Me.List.Count - 1
                Me.List(i).DXFLayer = Me.DXFLayer
            Next
        End If
    End Sub

End Class
Public Class LineLoad
    Inherits LineloadBase3D

    ''' <summary>
    ''' 說明文字
    ''' </summary>
    Private mText As vp_Text
    ''' <summary>
    ''' Points to the label made by the last SetValue call. It is Nothing until SetValue runs and is
    ''' replaced on each call.
    ''' </summary>
    Public ReadOnly Property Text() As vp_Text
        Get
            Return Me.mText
        End Get
    End Property

    Overloads Sub SetValue(q As Double, startPoint As PointF, endPoint As PointF, height As Double,
                           maxLoadValue As Double, Text As String, loadType As LoadType)
        ' Example of the scaling: height 2, q = -5 and maxLoadValue 10 give 1. A maxLoadValue of 0
        ' turns scaling off and avoids a division by zero, so the load is drawn at full height.
        Dim mHeight As Double
        If maxLoadValue = 0 Then
            mHeight = height
        Else
            mHeight = height * System.Math.Abs(q / maxLoadValue)
        End If

        '已有舊資料先清除
        Me.Clear()
        ' A loadType other than Load or Moment draws only the label.
        Select Case loadType
            Case LoadType.Load
                ' Uses the four-argument overload, so strip loads get arrowheads at both ends.
                ' That overload clears again, which has no effect right after the Clear above.
                MyBase.SetValue(q, startPoint, endPoint, mHeight)
            Case LoadType.Moment
                MyBase.SetValueMoment(q, startPoint, endPoint, mHeight)
        End Select


        '說明文字
        Me.mText = New vp_Text
        Me.Add(mText)
        ' The label is added after the load geometry, at the segment midpoint and the top of the
        ' scaled face. It is given the DXFLayer here because the layer loop in the base methods
        ' ran before the label existed.
        Me.mText.SetValue((startPoint.X + endPoint.X) / 2, (startPoint.Y + endPoint.Y) / 2, mHeight, Text)
        Me.mText.Color = Me.LineColor
        Me.mText.HorizontalAlignment = StringAlignment.Center
        Me.mText.VerticalAlignment = StringAlignment.Far
        Me.mText.DXFLayer = Me.DXFLayer
    End Sub
End Class

''' <summary>
''' 平面分佈載重
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class DistributedLoad
    Inherits vp_PartPicture

    Private mLineColor As Color = Color.Green
    ''' <summary>
    ''' 繪圖色彩
    ''' </summary>
    Public Property LineColor() As Color
        Get
            Return Viewport.ConvertColor(mLineColor)
        End Get
        Set(ByVal value As Color)
            If Me.mLineColor = value Then Return
            Me.mLineColor = value
            '設定子物件的顏色
            For i As Integer = 0 To Me.List.Count - 1
                Dim mThisType As Type = Me.List(i).GetType
                Dim mPI As Reflection.PropertyInfo = mThisType.GetProperty("LineColor")
                If mPI IsNot Nothing Then
                    mPI.SetValue(Me.List(i), Me.mLineColor, Nothing)
                Else
                    ' Children without LineColor fall back to a Color property, so the vp_Text
                    ' label, which is coloured through Color, also follows colour changes.
                    mPI = mThisType.GetProperty("Color")
                    If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineColor, Nothing)
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' This same instance is handed to each edge's LineloadBase3D in SetValue.
    ''' </summary>
    Private mLineWidth As New cLineWith
    ''' <summary>
    ''' 線寬設定
    ''' </summary>
    Public Property LineWidth() As cLineWith
        Get
            Return Me.mLineWidth
        End Get
        Set(ByVal value As cLineWith)
            If Me.mLineWidth Is value Then Return
            Me.mLineWidth = value
            Me.SetLineWidthSubObjects()
        End Set
    End Property
    Public Sub SetLineWidth(ScreenWidth As Single, PrinterWidth As Single)
        Me.mLineWidth.Screen = ScreenWidth
        Me.mLineWidth.Printer = PrinterWidth
        Me.SetLineWidthSubObjects()
    End Sub
    Private Sub SetLineWidthSubObjects()
        '設定子物件的線寬
        For i As Integer = 0 To Me.List.Count - 1
            Dim mPI As Reflection.PropertyInfo = Me.List(i).GetType.GetProperty("LineWidth")
            If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineWidth, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' 說明文字
    ''' </summary>
    Private mText As vp_Text
    Public ReadOnly Property Text() As vp_Text
        Get
            Return Me.mText
        End Get
    End Property

    ''' <summary>
    ''' Without maxLoadValue the load is drawn at full height.
    ''' </summary>
    Sub SetValue(q As Double, points As List(Of PointF), height As Double, Text As String)
        SetValue(q, points, height, 0, Text)
    End Sub

    Sub SetValue(q As Double, points As List(Of PointF), height As Double,
                 maxLoadValue As Double, Text As String)
        Dim mHeight As Double
        If maxLoadValue = 0 Then
            mHeight = height
        Else
            mHeight = height * System.Math.Abs(q / maxLoadValue)
        End If

        Me.Clear()


        ' points is treated as a closed outline: vertex i joins i + 1, and the last vertex wraps
        ' back to points(0). Three points give the edges 0→1, 1→2 and 2→0. Each edge has an
        ' arrowhead only at its start, so each corner gets one.
        For i As Integer = 0 To points.Count - 1

            Dim LNL As New LineloadBase3D
            Me.Add(LNL)
            If i < points.Count - 1 Then
                LNL.SetValue(q, points(i), points(i + 1), mHeight, True, False)
            Else
                LNL.SetValue(q, points(i), points(0), mHeight, True, False)
            End If

            ' Colour and width are set after the edge is built, so they reach its children through
            ' the LineloadBase3D setters. The colour step returns early when the colour equals
            ' that edge's default green.
            LNL.LineColor = Me.mLineColor
            LNL.LineWidth = Me.mLineWidth
        Next

        Dim cX As Double, cY As Double
        ' Geo.CentroidXY returns the centre through cX and cY, and the label is centred there at
        ' the scaled height.
        Geo.CentroidXY(points, cX, cY)

        '標註
        Me.mText = New vp_Text
        Me.Add(mText)
        Me.mText.SetValue(cX, cY, mHeight, Text)
        Me.mText.Color = Me.mLineColor
        Me.mText.HorizontalAlignment = StringAlignment.Center
        Me.mText.VerticalAlignment = StringAlignment.Center
        ' Runs after the label is added, so the label gets the layer as well.
        If Me.DXFLayer.Length > 0 Then
            For i As Integer = 0 To Me.List.Count - 1
                Me.List(i).DXFLayer = Me.DXFLayer
            Next
        End If
    End Sub
End Class

''' <summary>
''' 單一集中載重
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class PointLoad3D
    Inherits vp_PartPicture

    Private mLineColor As Color = Color.Green
    ''' <summary>
    ''' 繪圖色彩
    ''' </summary>
    Public Property LineColor() As Color
        Get
            Return Viewport.ConvertColor(mLineColor)
        End Get
        Set(ByVal value As Color)
            If Me.mLineColor = value Then Return
            Me.mLineColor = value
            '設定子物件的顏色
            For i As Integer = 0 To Me.List.Count - 1
                Dim mThisType As Type = Me.List(i).GetType
                Dim mPI As Reflection.PropertyInfo = mThisType.GetProperty("LineColor")
                If mPI IsNot Nothing Then
                    mPI.SetValue(Me.List(i), Me.mLineColor, Nothing)
                Else
                    mPI = mThisType.GetProperty("Color")
                    If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineColor, Nothing)
                End If
            Next
        End Set
    End Property
    Private mLineWidth As New cLineWith
    ''' <summary>
    ''' 線寬設定
    ''' </summary>
    Public Property LineWidth() As cLineWith
        Get
            Return Me.mLineWidth
        End Get
        Set(ByVal value As cLineWith)
            If Me.mLineWidth Is value Then Return
            Me.mLineWidth = value
            Me.SetLineWidthSubObjects()
        End Set
    End Property
    Public Sub SetLineWidth(ScreenWidth As Single, PrinterWidth As Single)
        Me.mLineWidth.Screen = ScreenWidth
        Me.mLineWidth.Printer = PrinterWidth
        Me.SetLineWidthSubObjects()
    End Sub
    Private Sub SetLineWidthSubObjects()
        '設定子物件的線寬
        For i As Integer = 0 To Me.List.Count - 1
            Dim mPI As Reflection.PropertyInfo = Me.List(i).GetType.GetProperty("LineWidth")
            If mPI IsNot Nothing Then mPI.SetValue(Me.List(i), Me.mLineWidth, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' 說明文字
    ''' </summary>
    Private mText As vp_Text
    Public ReadOnly Property Text() As vp_Text
        Get
            Return Me.mText
        End Get
    End Property
    ''' <summary>
    ''' Passes a maxLoadValue of 0, so the stem is drawn at full height.
    ''' </summary>
    Sub SetValue(q As Double, insertPoint As PointF, height As Double, Text As String, loadType As MomentLoadType)
        Me.SetValue(q, insertPoint, height, 0, Text, loadType)
    End Sub

    Sub SetValue(loadValue As Double, insertPoint As PointF, height As Double,
                 maxLoadValue As Double, Text As String, loadType As MomentLoadType)
        Dim mHeight As Double
        If maxLoadValue = 0 Then
            mHeight = height
        Else
            mHeight = height * System.Math.Abs(loadValue / maxLoadValue)
        End If

        '已有舊資料先清除
        Me.Clear()
        ' The base of the load at z = 0, and the pivot for every turn below.
        Dim InsertPoint1 As New vp_Point(insertPoint.X, insertPoint.Y, 0)
        Dim iLine As New vp_Line
        Me.Add(iLine)
        iLine.LineColor = Me.mLineColor
        iLine.LineWidth = Me.mLineWidth
        ' A vertical stem from z = 0 to the scaled height; the label is centred on its top.
        iLine.SetValue(insertPoint.X, insertPoint.Y, 0, insertPoint.X, insertPoint.Y, mHeight)
        Me.mText = New vp_Text
        Me.Add(mText)
        Me.mText.SetValue(insertPoint.X, insertPoint.Y, mHeight, Text)
        Me.mText.Color = Me.mLineColor
        Me.mText.HorizontalAlignment = StringAlignment.Center
        Me.mText.VerticalAlignment = StringAlignment.Center

        ' V keeps everything upright. Mx and My tilt the stem, label and arrowheads by ±90 through
        ' the second or the first DriveXYZ angle. The sign follows loadValue, and zero counts as
        ' positive.
        Select Case loadType
            Case MomentLoadType.V
                '增加載重箭頭
                Dim arrowL As Double = (0.15 * height)
                Dim tta1 As Double = 0
                Dim ah As New ArrowHead
                Me.Add(ah)
                ah.LineColor = Me.mLineColor
                ah.SetValue(InsertPoint1, arrowL / 2, arrowL, 0, 0, tta1)
            Case MomentLoadType.Mx
                Dim theta As Double
                ' IIf returns Object, so the chosen value is converted to Double on assignment.
                theta = IIf(loadValue >= 0, -90, +90)

                mText.DriveXYZ(InsertPoint1, 0, theta, 0)
                iLine.DriveXYZ(InsertPoint1, 0, theta, 0)

                Dim arrowL As Double = (0.15 * height)
                Dim tta1 As Double = 0
                Dim ah As New ArrowHead
                Me.Add(ah)
                ah.LineColor = Me.mLineColor
                ah.SetValue(InsertPoint1, arrowL / 2, arrowL, 0, 0, tta1)
                ah.DriveXYZ(InsertPoint1, 0, theta, 0)
                ah = New ArrowHead
                Me.Add(ah)
                ah.LineColor = Me.mLineColor
                ' The second arrowhead sits arrowL higher on the stem before the turn, which gives
                ' the double arrowhead. Both are turned by the same theta about InsertPoint1, so
                ' they stay on the stem.
                ah.SetValue(New vp_Point(insertPoint.X, insertPoint.Y, arrowL), arrowL / 2, arrowL, 0, 0, tta1)
                ah.DriveXYZ(InsertPoint1, 0, theta, 0)
            Case MomentLoadType.My
                ' My uses the opposite sign choice from Mx, 90 for loadValue ≥ 0, and passes theta
                ' as the first DriveXYZ angle.
                Dim theta As Double = IIf(loadValue >= 0, 90, -90)


                mText.DriveXYZ(InsertPoint1, theta, 0, 0)
                iLine.DriveXYZ(InsertPoint1, theta, 0, 0)

                '增加載重箭頭
                Dim arrowL As Double = (0.15 * height)
                Dim tta1 As Double = 0
                Dim ah As New ArrowHead
                Me.Add(ah)
                ah.LineColor = Me.mLineColor
                ah.SetValue(InsertPoint1, arrowL / 2, arrowL, 0, 0, tta1)
                ah.DriveXYZ(InsertPoint1, theta, 0, 0)
                ah = New ArrowHead
                Me.Add(ah)
                ah.LineColor = Me.mLineColor
                ah.SetValue(New vp_Point(insertPoint.X, insertPoint.Y, arrowL), arrowL / 2, arrowL, 0, 0, tta1)
                ah.DriveXYZ(InsertPoint1, theta, 0, 0)
        End Select

        ' Runs last, so the stem, label and every arrowhead receive the parent's layer when one is
        ' set.
        If Me.DXFLayer.Length > 0 Then
            For i As Integer = 0 To Me.List.Count - 1
                Me.List(i).DXFLayer = Me.DXFLayer
            Next
        End If
    End Sub
End Class
