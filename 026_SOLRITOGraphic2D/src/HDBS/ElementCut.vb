' Builds two-dimensional section drawings from an IPositionHDBS. StudRailElementCut draws one stud
' rail as a strip rectangle with anchor cuts, placed either at the bottom level or the top level
' of the slab. WallCut draws the supporting wall as a filled rectangle with four outline lines.
' Both read slab and support geometry from the position given to Init and draw in centimetres.
' Colours come from an optional ColorProxyController and stay bound to it.
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.ViewGraphic
Imports SellaVia.ViewGraphic.vp_Viewport
Imports SellaVia.ViewGraphic.vp_Rectangle
Imports SellaVia.ViewGraphic.vp_RectangleP
Imports SellaVia.ViewGraphic.vp_Line
Imports SellaVia.ViewGraphic.vp_DimensionalObject
Imports SellaVia.ViewGraphic.vp_Dimensional_Line
Imports SellaVia.ViewGraphic.vp_LineBase
Imports SellaVia.ViewGraphic.vp_AreaBasis
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Namespace HDBS

Public Class StudRailElementCut
  Inherits AbstractBindingPartPicture

#Region "Construction"
  ''' <summary>
  ''' isDown selects the bottom level of the slab and isParallel selects the view with one anchor
  ''' and no dimension lines. The unit taken from the viewport is used only to format dimension
  ''' text.
  ''' </summary>
  Public Sub New(ByVal viewPort As vp_Viewport, ByVal studRailElement As IStudRailElement, ByVal isDown As Boolean, ByVal isParallel As Boolean, ByVal serviceContainer As SOLRITO.Contracts.IApplicationService)
    MyBase.New(viewPort, serviceContainer)
    _studRailElement = studRailElement
    _isDown = isDown
    _isParallel = isParallel
    _CurrentLinearUnit = Linear.GetUnit(Viewport.SecondaryLMeasure_Str)
  End Sub
#End Region

#Region "Private Fields"

  ''' <summary>
  ''' Each shape is created inside Init, so nothing is drawn until Init is called.
  ''' </summary>
  Private _position As SOLRITO.Contracts.HDBS.IPositionHDBS
  Private _strip As New vp_Rectangle
  Private _studRailElement As IStudRailElement
  Private _isDown As Boolean
  Private _isParallel As Boolean
  Private _CurrentLinearUnit As MeasurementUnit(Of Linear)
#End Region

#Region "Public Methode"
  Public Sub Init(ByVal position As SOLRITO.Contracts.HDBS.IPositionHDBS)
    _position = position
    ' If the proxy is missing, the strip keeps its default fill and anchors get Color.Empty.
    ' Otherwise, one-way bindings keep the shapes' colours in step with the proxy.
    Dim colorProxy = m_serviceProvider.GetService(Of ColorProxyController)()
    _strip = New vp_Rectangle()
    MyBase.Add(_strip)
    If Not colorProxy Is Nothing Then
      _strip.FillColor = colorProxy.StudRailBarColor
      m_bindings.AddOneWay(Function() colorProxy.StudRailBarColor, Function() _strip.FillColor)
    End If
    ' Parallel view shows the strip across its width, starting at minus half the width. A 40 mm
    ' strip starts at -2 cm. The other view shows the strip along its length minus 2 mm.
    If _isParallel Then
      _strip.SetValueC(-ConvertLinear(_studRailElement.StripWidth).Value(measurementUnit) / 2.0R, 0.0R, ConvertLinear(_studRailElement.StripWidth).Value(measurementUnit), ConvertLinear(_studRailElement.StripThickness).Value(measurementUnit))
    Else
      _strip.SetValueC(0.0R, 0.0R, ConvertLinear(_studRailElement.Length - 2.0R).Value(measurementUnit), ConvertLinear(_studRailElement.StripThickness).Value(measurementUnit))
    End If
    Dim thickness As Double = 0.0R
    Dim level As Double = 0.0R
    ' Bottom rails sit at the bottom cover Cu. Top rails sit at slab height H minus the top cover
    ' Co. With H = 30 cm and Co = 3 cm, the level is 27 cm.
    If _isDown Then
      level = _position.Geometry.Slab.Cu.Value(measurementUnit)
    Else
      level = position.Geometry.Slab.H.Value(measurementUnit) - _position.Geometry.Slab.Co.Value(measurementUnit)
    End If

    ' Parallel view draws only the first anchor, so Anchors must hold at least one entry here. The
    ' anchor stays at x = 0 because thickness is still zero.
    If _isParallel Then
      Dim anchorCut = New AnchorCut(_studRailElement.Anchors(0), Viewport, If(colorProxy Is Nothing, Color.Empty, colorProxy.StudRailAnchorColor))
      If Not colorProxy Is Nothing Then
        m_bindings.AddOneWay(Function() colorProxy.StudRailAnchorColor, Function() anchorCut.FillColor)
      End If
      MyBase.Add(anchorCut)
      If _isDown Then
        ' The anchor is offset by half its height ha, upward from a bottom level and downward from
        ' a top level.
        anchorCut.Move(thickness, level + ConvertLinear(_studRailElement.Anchors(0).ha / 2.0R).Value(measurementUnit))
      Else
        anchorCut.Move(thickness, level - ConvertLinear(_studRailElement.Anchors(0).ha / 2.0R).Value(measurementUnit))
      End If
    Else
      For Each v In _studRailElement.Anchors
        Dim anchorCut = New AnchorCut(v, Viewport, If(colorProxy Is Nothing, Color.Empty, colorProxy.StudRailAnchorColor))
        If Not colorProxy Is Nothing Then
          m_bindings.AddOneWay(Function() colorProxy.StudRailAnchorColor, Function() anchorCut.FillColor)
        End If
        MyBase.Add(anchorCut)
        ' Each anchor's Distance is added before it is placed, so Distance is the gap from the
        ' previous anchor, or from the strip start for the first one. Distances of 50, 100 and 100
        ' mm put the anchors at 5, 15 and 25 cm.
        thickness += ConvertLinear(v.Distance).Value(measurementUnit)
        If _isDown Then
          anchorCut.Move(thickness, level + ConvertLinear(v.ha / 2.0R).Value(measurementUnit))
        Else
          anchorCut.Move(thickness, level - ConvertLinear(v.ha / 2.0R).Value(measurementUnit))
        End If
      Next
    End If
    ' Strip movement comes after the anchors. Bottom strips move down by the strip thickness from
    ' the level, and top strips move to the level itself.
    If _isDown Then
      _strip.Move(0.0R, level - ConvertLinear(_studRailElement.StripThickness).Value(measurementUnit))
    Else
      _strip.Move(0.0R, level)
    End If
    If Not _isParallel Then
      SetDimensionLines()
    End If
  End Sub


#End Region

#Region "Private Methode"
  ''' <summary>
  ''' Treats every raw geometry value as millimetres. Callers then read it in measurementUnit (cm)
  ''' for drawing.
  ''' </summary>
  Private Function ConvertLinear(ByVal arg As Double) As Linear
    Return Linear.Create(arg, Linear.mm)
  End Function


  ''' <summary>
  ''' Dimension lines are chained along y = 0. buff.X holds the end of the last line so that the
  ''' next line starts there.
  ''' </summary>
  Private Sub SetDimensionLines()
    Dim buff As PointF = New PointF(0.0F, 0.0F)
    Dim colorProxy = m_serviceProvider.GetService(Of ColorProxyController)()
    ' The first line spans the first anchor's distance from the strip start.
    If _studRailElement.Anchors.Count > 0 Then
      Dim line = New vp_Dimensional_Line(Viewport)
      If Not colorProxy Is Nothing Then
        line.LineColor = colorProxy.DimensionLineColor
        m_bindings.AddOneWay(Function() colorProxy.DimensionLineColor, Function() line.LineColor)
      End If
      MyBase.Add(line)
      line.SetValue(buff.X, buff.Y, buff.X + ConvertLinear(_studRailElement.Anchors(0).Distance).Value(measurementUnit), 0.0R, "")
      buff.X += ConvertLinear(_studRailElement.Anchors(0).Distance).Value(measurementUnit)
    End If
    ' With three or more anchors, the remaining gaps are merged into one line. That line is
    ' labelled count minus one times the second anchor's distance. Four anchors with distances 50,
    ' 100, 100 and 100 mm give 5→35 cm with text "3x100" when the current unit is mm.
    If _studRailElement.Anchors.Count > 2 Then
      Dim span As Double = 0.0R
      For i As Integer = 1 To _studRailElement.Anchors.Count - 1
        span += ConvertLinear(_studRailElement.Anchors(i).Distance).Value(measurementUnit)
      Next
      Dim line = New vp_Dimensional_Line(Viewport)
      If Not colorProxy Is Nothing Then
        line.LineColor = colorProxy.DimensionLineColor
        m_bindings.AddOneWay(Function() colorProxy.DimensionLineColor, Function() line.LineColor)
      End If
      MyBase.Add(line)
      line.TextPortrayal = SellaVia.ViewGraphic.vp_DimensionalObject.eTextPortrayal.Text
      line.SetValue(buff.X, buff.Y, buff.X + span, 0.0R, String.Format("{0}x{1}", _studRailElement.Anchors.Count - 1, MeasurementConverter(_studRailElement.Anchors(1).Distance)))
      buff.X += span
    Else

      ' With exactly two anchors, the second gap gets its own unlabelled line.
      If _studRailElement.Anchors.Count > 1 Then
        Dim line = New vp_Dimensional_Line(Viewport)
        If Not colorProxy Is Nothing Then
          line.LineColor = colorProxy.DimensionLineColor
          m_bindings.AddOneWay(Function() colorProxy.DimensionLineColor, Function() line.LineColor)
        End If
        MyBase.Add(line)
        line.SetValue(buff.X, buff.Y, buff.X + ConvertLinear(_studRailElement.Anchors(1).Distance).Value(measurementUnit), 0.0R, "")
        buff.X += ConvertLinear(_studRailElement.Anchors(1).Distance).Value(measurementUnit)
      End If
    End If
      ' The closing line runs from buff.X to the full Length, since X plus (Length minus X) equals
      ' Length. With no anchors, it covers the whole rail from 0.
      Dim lengthLine = New vp_Dimensional_Line(Viewport)
      If Not colorProxy Is Nothing Then
        lengthLine.LineColor = colorProxy.DimensionLineColor
        m_bindings.AddOneWay(Function() colorProxy.DimensionLineColor, Function() lengthLine.LineColor)
      End If
      MyBase.Add(lengthLine)
      lengthLine.SetValue(buff.X, buff.Y, buff.X + (ConvertLinear(_studRailElement.Length).Value(measurementUnit) - buff.X), 0.0R, "")
  End Sub

  ''' <summary>
  ''' Converts a millimetre value into the viewport's secondary unit, only for label text.
  ''' </summary>
  Private Function MeasurementConverter(ByVal value As Double) As Double
    Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(value, Linear.mm, _CurrentLinearUnit)
  End Function


#End Region

#Region "Constant"
  ''' <summary>
  ''' Drawing unit for all coordinates in this class.
  ''' </summary>
  Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm
#End Region
End Class

#Region "WallCut"
''' <summary>
''' Caches its shapes in fields so that a redraw updates them in place instead of adding duplicates.
''' </summary>
Public Class WallCut
  Inherits AGraphicItemHDBS
  Private pos As IPositionHDBS = Nothing
  Private rectangle As vp_Rectangle = Nothing
  Private leftLine As vp_Line
  Private rightLine As vp_Line
  Private topLine As vp_Line
  Private bottomLine As vp_Line
  ''' <summary>
  ''' Fixed wall height in drawing units. The wall is drawn from 0 down to -30.
  ''' </summary>
  Public Const WALLHEIGHT As Double = 30.0R
#Region "Construction"
  Public Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As SOLRITO.Contracts.IApplicationService)
    MyBase.New(_Viewport, serviceContainer)
  End Sub

#End Region

#Region "Implementation AGraphicHDBS"
  ''' <summary>
  ''' Clears earlier shapes before storing the new position. Modify and InitPrinting rely on pos
  ''' having been set here first.
  ''' </summary>
  Public Overrides Sub Init(ByRef position As SOLRITO.Contracts.HDBS.IPositionHDBS)
    Clear()
    pos = position
    InitWall()
  End Sub

  Public Overrides Sub Modify(changedProperty As String)
    InitWall()
  End Sub

  Public Overrides Sub InitPrinting(specification As String)
    InitWall()
  End Sub

  ''' <summary>
  ''' Each shape is created and added only if its field is Nothing. After that, only its coordinates
  ''' and dash patterns are reset.
  ''' </summary>
  Private Sub InitWall()
    Dim support = pos.Geometry.Support

    If rectangle Is Nothing Then
      rectangle = New vp_Rectangle()
      rectangle.FillColor = Color.LightGray
      rectangle.LineColor = Color.LightGray
      Add(rectangle)
    End If
    ' Wall thickness T is centred on x = 0. With T = 24 cm, the wall spans -12 to 12.
    rectangle.SetValue(-support.T.Value(measurementUnit) / 2.0R, 0.0R, support.T.Value(measurementUnit) / 2.0R, -WALLHEIGHT)
    If leftLine Is Nothing Then
      leftLine = New vp_Line()
      Add(leftLine)
    End If
    ' The outline lines follow the rectangle's Bounds. Setting the rectangle first is what keeps
    ' them aligned.
    leftLine.SetValue(rectangle.Bounds.X, rectangle.Bounds.Y, rectangle.Bounds.X, rectangle.Bounds.Y + rectangle.Bounds.Height)
    If topLine Is Nothing Then
      topLine = New vp_Line()
      Add(topLine)
    End If
    topLine.SetValue(rectangle.Bounds.X, rectangle.Bounds.Y + rectangle.Bounds.Height, rectangle.Bounds.X + rectangle.Bounds.Width, rectangle.Bounds.Y + rectangle.Bounds.Height)
    'TopLine -> determine  if line continues (ContinuesLeft) .... like slab transition
    If pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.ContinuesLeft Then
      ' A dashed pattern marks a continuing slab. The empty array restores a solid line on redraw.
      topLine.LineDashPattern = {5, 5}
    Else
      topLine.LineDashPattern = {}
    End If
    If rightLine Is Nothing Then
      rightLine = New vp_Line()
      Add(rightLine)
    End If
    rightLine.SetValue(rectangle.Bounds.X + rectangle.Bounds.Width, rectangle.Bounds.Y + rectangle.Bounds.Height,
                       rectangle.Bounds.X + rectangle.Bounds.Width, rectangle.Bounds.Y)
    If bottomLine Is Nothing Then
      bottomLine = New vp_Line()
      Add(bottomLine)
    End If
    bottomLine.SetValue(rectangle.Bounds.X + rectangle.Bounds.Width, rectangle.Bounds.Y, rectangle.Bounds.X, rectangle.Bounds.Y)
    'Bottomline -> determine  if line continues (ContinuesRight) 
    If pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.ContinuesRight Then
      bottomLine.LineDashPattern = {5, 5}
    Else
      bottomLine.LineDashPattern = {}
    End If
  End Sub

  ''' <summary>
  ''' Resetting the fields matters because MyBase.Clear removes the shapes. Without the reset,
  ''' InitWall would update shapes that are no longer shown.
  ''' </summary>
  Public Overrides Sub Clear()
    MyBase.Clear()
    rectangle = Nothing
    leftLine = Nothing
    rightLine = Nothing
    topLine = Nothing
    bottomLine = Nothing
  End Sub

#End Region

#Region "Constant"
  Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm
#End Region
End Class
#End Region

Public Class AnchorAreasPlan

End Class
End Namespace
