Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Writes a drawing as an ASCII DXF file (AutoCAD R12). DXF_Start opens it; limits, viewport,
''' layers and entities are collected and DXF_Close writes header, tables and entities in the
''' order the format asks for. Colours are AutoCAD colour numbers, angles degrees.
''' </summary>
Public Class DXFFormat

    ''' <summary>DXF text height (cap height) per font height.</summary>
    Public Const TextHeightFactor As Double = 0.7

    ''' <summary>
    ''' One shared writer whose fields carry a single drawing from DXF_Start to DXF_Close, so two
    ''' drawings must not be built through it at the same time.
    ''' </summary>
    Public Shared ReadOnly Property Obj As New DXFFormat

    Private _FileName As String
    Private _Scale As Double = 1
    Private _LimMin As New PointF
    Private _LimMax As New PointF
    Private _View As RectangleF
    Private ReadOnly _Layers As New List(Of String)
    Private ReadOnly _Entities As New StringBuilder

    ''' <summary>Starts a drawing whose coordinates are multiplied by scale; False when the file cannot be written.</summary>
    Public Function DXF_Start(fileName As String, scale As Double) As Boolean
        ' Writing an empty file tests that the path can be written and truncates any earlier
        ' content. Only the four listed exception types give False; any other is thrown on.
        Try
            File.WriteAllText(fileName, String.Empty)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            Return False
        End Try
        _FileName = fileName
        _Scale = scale
        ' Everything from a previous drawing is reset, so limits and view stay zero until
        ' DXF_Limiten and DXF_VPORT are called.
        _LimMin = New PointF
        _LimMax = New PointF
        _View = RectangleF.Empty
        _Layers.Clear()
        _Entities.Clear()
        Return True
    End Function

    Public Sub DXF_Limiten(minX As Double, maxX As Double, minY As Double, maxY As Double)
        ' Limits and view are scaled once here and stored as Single, while entity coordinates are
        ' scaled as they are written.
        _LimMin = New PointF(CSng(minX * _Scale), CSng(minY * _Scale))
        _LimMax = New PointF(CSng(maxX * _Scale), CSng(maxY * _Scale))
    End Sub

    Public Sub DXF_VPORT(minX As Double, maxX As Double, minY As Double, maxY As Double)
        ' FromLTRB with maxY below minY gives a negative height, for which DXF_Close falls back to
        ' height 1 and aspect 1.
        _View = RectangleF.FromLTRB(CSng(minX * _Scale), CSng(minY * _Scale), CSng(maxX * _Scale), CSng(maxY * _Scale))
    End Sub

    Public Sub DXF_Layer(name As String)
        AddLayer(name)
    End Sub

    Public Sub DXF_Line(layer As String, color As Integer, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)
        Entity("LINE", layer, color)
        Point(10, x1, y1, z1)
        Point(11, x2, y2, z2)
    End Sub

    Public Sub DXF_Polyline_Start(layer As String, color As Integer, closed As Boolean)
        Entity("POLYLINE", layer, color)
        ' Group 66 = 1 announces that VERTEX entities follow, ended by DXF_Polyline_Ende. Flag 8
        ' marks a 3D polyline, so a closed one writes 9 and an open one 8.
        Pair(66, 1)
        Point(10, 0, 0, 0)
        Pair(70, If(closed, 1, 0) Or 8)
    End Sub

    Public Sub DXF_Polyline_InsertPunkt(layer As String, color As Integer, x As Double, y As Double, z As Double)
        Entity("VERTEX", layer, color)
        Point(10, x, y, z)
        ' Flag 32 marks a vertex of a 3D polyline, matching flag 8 on the POLYLINE.
        Pair(70, 32)
    End Sub

    Public Sub DXF_Polyline_Ende(layer As String)
        ' SEQEND ends the vertex run; it takes a layer but no colour.
        Pair(0, "SEQEND")
        Pair(8, LayerName(layer))
    End Sub

    Public Sub DXF_Circle(layer As String, color As Integer, x As Double, y As Double, z As Double, radius As Double)
        Entity("CIRCLE", layer, color)
        Point(10, x, y, z)
        Pair(40, Number(radius * _Scale))
    End Sub

    Public Sub DXFARC(layer As String, color As Integer, x As Double, y As Double, z As Double, radius As Double, startAngle As Double, endAngle As Double)
        Entity("ARC", layer, color)
        Point(10, x, y, z)
        Pair(40, Number(radius * _Scale))
        ' Angles are written as given, in degrees; only the centre and radius are scaled.
        Pair(50, Number(startAngle))
        Pair(51, Number(endAngle))
    End Sub

    ''' <summary>Text at its base line; alignment 0 = left, 1 = centre, 2 = right of the insert point.</summary>
    Public Sub DXF_Text(layer As String, color As Integer, x As Double, y As Double, z As Double, height As Double, alignment As Byte, angle As Double, text As String)
        Entity("TEXT", layer, color)
        Point(10, x, y, z)
        ' Example: font height 10 at scale 2 gives a DXF height of 10 × 0.7 × 2 = 14.
        Pair(40, Number(height * TextHeightFactor * _Scale))
        Pair(1, text)
        Pair(50, Number(angle))
        ' For aligned text the DXF format anchors on the second point 11, so the same point is
        ' written there; left-aligned text writes only point 10.
        If alignment <> 0 Then
            Pair(72, alignment)
            Point(11, x, y, z)
        End If
    End Sub

    Public Sub DXF_Close()
        Dim dxf As New StringBuilder
        Dim section = Sub(name As String)
                          AppendPair(dxf, 0, "SECTION")
                          AppendPair(dxf, 2, name)
                      End Sub

        section("HEADER")
        AppendPair(dxf, 9, "$ACADVER") : AppendPair(dxf, 1, "AC1009")
        AppendPair(dxf, 9, "$LIMMIN") : AppendPair(dxf, 10, Number(_LimMin.X)) : AppendPair(dxf, 20, Number(_LimMin.Y))
        AppendPair(dxf, 9, "$LIMMAX") : AppendPair(dxf, 10, Number(_LimMax.X)) : AppendPair(dxf, 20, Number(_LimMax.Y))
        AppendPair(dxf, 0, "ENDSEC")

        section("TABLES")
        AppendPair(dxf, 0, "TABLE") : AppendPair(dxf, 2, "VPORT") : AppendPair(dxf, 70, 1)
        AppendPair(dxf, 0, "VPORT") : AppendPair(dxf, 2, "*ACTIVE") : AppendPair(dxf, 70, 0)
        ' Example: a view from 0 to 200 in X and 0 to 100 in Y gives centre (100, 50), height 100
        ' and aspect 2.
        AppendPair(dxf, 12, Number(_View.X + _View.Width / 2)) : AppendPair(dxf, 22, Number(_View.Y + _View.Height / 2))
        AppendPair(dxf, 40, Number(If(_View.Height > 0, _View.Height, 1)))
        AppendPair(dxf, 41, Number(If(_View.Height > 0, _View.Width / _View.Height, 1)))
        AppendPair(dxf, 0, "ENDTAB")
        ' Written after all entities exist, so the count and list include every layer that
        ' LayerName added while they were written.
        AppendPair(dxf, 0, "TABLE") : AppendPair(dxf, 2, "LAYER") : AppendPair(dxf, 70, _Layers.Count)
        For Each name As String In _Layers
            AppendPair(dxf, 0, "LAYER") : AppendPair(dxf, 2, name) : AppendPair(dxf, 70, 0)
            ' Each layer is declared with colour 7 and a continuous line type; entities set their
            ' own colour with group 62.
            AppendPair(dxf, 62, 7) : AppendPair(dxf, 6, "CONTINUOUS")
        Next
        AppendPair(dxf, 0, "ENDTAB")
        AppendPair(dxf, 0, "ENDSEC")

        section("ENTITIES")
        dxf.Append(_Entities)
        AppendPair(dxf, 0, "ENDSEC")
        AppendPair(dxf, 0, "EOF")

        File.WriteAllText(_FileName, dxf.ToString, Encoding.Default)
        ' Only the entities are cleared; file name, scale, layers, limits and view stay until the
        ' next DXF_Start.
        _Entities.Clear()
    End Sub

    Private Sub Entity(type As String, layer As String, color As Integer)
        ' Group 0 must come first, as it starts the entity; LayerName also records the layer for
        ' the LAYER table.
        Pair(0, type)
        Pair(8, LayerName(layer))
        Pair(62, color)
    End Sub

    ''' <summary>An empty layer name stands for layer "0"; every name used is declared in the LAYER table.</summary>
    Private Function LayerName(layer As String) As String
        Dim name As String = If(String.IsNullOrEmpty(layer), "0", layer)
        AddLayer(name)
        Return name
    End Function

    Private Sub AddLayer(name As String)
        If String.IsNullOrEmpty(name) Then name = "0"
        If Not _Layers.Contains(name) Then _Layers.Add(name)
    End Sub

    Private Sub Point(code As Integer, x As Double, y As Double, z As Double)
        ' Codes follow the DXF scheme of X, then Y at code + 10 and Z at code + 20 (10/20/30 or
        ' 11/21/31), so only the X code is passed.
        Pair(code, Number(x * _Scale))
        Pair(code + 10, Number(y * _Scale))
        Pair(code + 20, Number(z * _Scale))
    End Sub

    Private Sub Pair(code As Integer, value As Object)
        AppendPair(_Entities, code, value)
    End Sub

    Private Shared Sub AppendPair(target As StringBuilder, code As Integer, value As Object)
        ' The code is padded to three characters and every line ends in CRLF, so code 8 becomes "
        ' 8".
        target.Append(code.ToString.PadLeft(3)).Append(vbCrLf).Append(value).Append(vbCrLf)
    End Sub

    Private Shared Function Number(value As Double) As String
        ' Invariant culture keeps the decimal point whatever the system locale. At least one and
        ' at most six decimals are written, so 3 gives "3.0" and 1/3 gives "0.333333".
        Return value.ToString("0.0#####", CultureInfo.InvariantCulture)
    End Function

End Class
