' vp_ViewBase is the abstract root of the drawable elements. It holds the owning viewport,
' visibility, a tag, a DXF layer and a bounds rectangle, and it declares the geometric operations
' each shape must implement. Its Clone makes a deep copy by binary serialisation and then
' re-attaches the viewport. cLineWith pairs a screen width with a printer width. vp_Text is a
' single label: SetValue places it, Draw renders it through a stack of GDI+ transforms and keeps
' the inverse for mouse hit tests, and DXF writes it as a text entity.
Imports System.Drawing.Printing
Imports System.Math
Imports System.ComponentModel
Imports SellaVia.ComponentModel
Imports SellaVia.Common
Imports SellaVia.Common.Geo
Imports System.Windows.Forms
<Serializable> _
Public MustInherit Class vp_ViewBase
	Implements IDisposable
	Implements IViewBase

	''' <summary>
	''' Excluded from serialisation, so a deserialised copy has no viewport until Clone or the
	''' caller sets one.
	''' </summary>
	<NonSerialized()> _
	Private mViewPort As vp_Viewport

	Private _Visible As Boolean = True
	Private _Tag As Object = Nothing

	''' <summary>
	''' Derived classes fill this in SetBounds. vp_Text keeps it as a zero-size rectangle at its
	''' insert point.
	''' </summary>
	Protected mBounds As RectangleF = Nothing
	Private _IsDisposed As Boolean = False

	''' <summary>
	''' An empty value means the viewport's layer is used, as the DXFLayer getter shows.
	''' </summary>
	Private _DXFLayer As String = String.Empty

	Public MustOverride Overloads Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
	Protected MustOverride Overloads Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
	Public MustOverride Overloads Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
	Public MustOverride Overloads Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
	Public MustOverride Overloads Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)

	Public MustOverride Overloads Sub Reset()
	Protected MustOverride Sub SetBounds()
	Protected MustOverride Sub SetMinMax()

	Protected Sub New()
	End Sub

	Public Overridable Property DXFLayer() As String
		Get
			' With no layer of its own the element reports the viewport's DXFLayer, so changing
			' the viewport's layer moves every element that never set one.
			If Me._DXFLayer.Length = 0 Then
				Return Me.Viewport.DXFLayer
			Else
				Return Me._DXFLayer
			End If
		End Get
		Set
			Me._DXFLayer = Value
			' A composite passes the layer down to each child in List. Leaf elements return
			' Nothing there and skip the loop.
			If List IsNot Nothing Then
				For i As Integer = 0 To List.Count - 1
					List(i).DXFLayer = Value
				Next
			End If
		End Set
	End Property

    Public Overridable Property Viewport() As vp_Viewport
        Get
            Return Me.mViewPort
        End Get
        Set(ByVal Value As vp_Viewport)
            Me.mViewPort = Value
        End Set
    End Property

    Public Overridable Property Visible() As Boolean
        Get
            Return Me._Visible
        End Get
        Set(ByVal Value As Boolean)
            Me._Visible = Value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return Me._Tag
        End Get
        Set(ByVal Value As Object)
            Me._Tag = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing marks a leaf. Composite elements override this to expose their children.
    ''' </summary>
    Public Overridable ReadOnly Property List() As List(Of vp_ViewBase)
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Bounds() As RectangleF
        Get
            Return Me.mBounds
        End Get
    End Property

    ''' <summary>
    ''' These defaults only show a message box naming the runtime type, so a subclass that draws or
    ''' exports must override them.
    ''' </summary>
    Public Overridable Sub Clear()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Overridable Sub Draw(ByRef objG As Graphics)
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Overridable Sub DXF()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Overridable Sub SVG()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag makes Dispose idempotent, so the FreeObject hook of a subclass runs at most
        ' once.
        If Not Me._IsDisposed Then
            Me.FreeObject()
            Me._IsDisposed = True
        End If
    End Sub

    Public Overridable Function IsMouseOver(ByRef e As MouseEventArgs) As Boolean
        Return False
    End Function

#Region " overloaded "
    ''' <summary>
    ''' Passing dz = 0 leaves Z unchanged in vp_Text.
    ''' </summary>
    Public Overridable Overloads Sub Move(ByVal dx As Double, ByVal dy As Double)
        Me.Move(dx, dy, 0)
    End Sub

    ''' <summary>
    ''' Passing z = 0 makes the target Z equal 0, so in vp_Text a point at Z 5 moved with MoveTo(1,
    ''' 2) ends at (1, 2, 0).
    ''' </summary>
    Public Overridable Overloads Sub MoveTo(ByVal x As Double, ByVal y As Double)
        Me.MoveTo(x, y, 0)
    End Sub

    ''' <summary>
    ''' Throws for every class that does not override it. vp_Text overrides it.
    ''' </summary>
    Public Overridable Shadows Sub DriveXYZ(ByVal DrivePoint As vp_Point, ByVal angleX As Double, ByVal angleY As Double, ByVal angleZ As Double)
        Throw New Exception(String.Format("Die Funktion DriveXYZ wurde für die Klasse ""{0}"" noch nicht implementiert.", Me.GetType().ToString()))
    End Sub

    ''' <summary>
    ''' A z factor of 0 multiplies Z by zero, so in vp_Text a 2D scaling also sets the insert
    ''' point's Z to 0.
    ''' </summary>
    Public Overloads Sub Scaling(ByVal x As Double, ByVal y As Double)
        Me.Scaling(x, y, 0)
    End Sub

    Public Overridable Function Clone() As vp_ViewBase
        ' Every object reachable through serialisable fields is written to memory and read back,
        ' so the clone gets its own copies. Every type in that graph must be serialisable or
        ' Serialize throws, and non-serialised fields come back as Nothing.
        Dim stream As New IO.MemoryStream
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Serialize(stream, Me)
        stream.Seek(0, IO.SeekOrigin.Begin)
        Clone = DirectCast(formatter.Deserialize(stream), vp_ViewBase)
        ' Goes through the Viewport property so overrides run. vp_Text uses this to hook the
        ' viewport's font events on the copy.
        Clone.Viewport = Me.Viewport
        stream.Close()
    End Function
#End Region

    Public Overridable Sub FreeObject()
    End Sub
End Class

<Serializable> _
Public Class cLineWith
    ''' <summary>
    ''' Screen is used for display and Printer while the viewport prints.
    ''' </summary>
    Private _Screen, _Printer As Single
    Public Sub New()
        Me._Screen = 1
        Me._Printer = 0.2F
    End Sub

    Public Property Screen() As Single
        Get
            Return Me._Screen
        End Get
        Set(ByVal Value As Single)
            Me._Screen = Value
        End Set
    End Property

    Public Property Printer() As Single
        Get
            Return Me._Printer
        End Get
        Set(ByVal Value As Single)
            Me._Printer = Value
        End Set
    End Property

    ''' <summary>
    ''' Scales the given instance in place and returns that same instance, so w * 2 also changes w
    ''' and any element sharing it. For example, the defaults 1 and 0.2 become 2 and 0.4.
    ''' </summary>
    Public Shared Operator *(ByVal lineWith As cLineWith, ByVal factor As Single) As cLineWith
        lineWith.Printer *= factor
        lineWith.Screen *= factor
        Return lineWith
    End Operator

End Class

<Serializable> _
Public Class vp_Text
	Inherits vp_ViewBase

    Public Enum DirectionTextAlign
        LeftToRight
        TopToBottom
        BottomToTop
    End Enum

    Private _InsertPoint As New vp_Point(0, 0)
    Protected ContentText As String = String.Empty

    ''' <summary>
    ''' SetValue overloads that take a font replace this one, as do the viewport's font events and
    ''' highlighting.
    ''' </summary>
    Private _Font As New Font("Arial", 8)
    Private _DXFColor As Byte = 7
    Private _Color As Color = Color.Black
    Private _DXFText As String = String.Empty

    ''' <summary>
    ''' Stored in radians, and Angle_DEG converts in both directions.
    ''' </summary>
    Private _Angle As Double = 0
    ''' <summary>
    ''' Holds the inverse of the transform from the last Draw. It is not serialised, so a new or
    ''' cloned text reports no mouse-over until it is drawn.
    ''' </summary>
    <NonSerialized> Private _Matrix As System.Drawing.Drawing2D.Matrix
    ''' <summary>
    ''' Rectangle in text-local coordinates at the origin with the measured size. It is compared
    ''' against points mapped through _Matrix.
    ''' </summary>
    Private _TextRectangle As New RectangleF

    Private _Overline As Boolean = False
    Private _LineWidth As New cLineWith

    ''' <summary>
    ''' In Draw, the defaults Near and Far put the text's left and bottom edges on the insert point.
    ''' </summary>
    Private _HorizontalAlignment As StringAlignment = StringAlignment.Near
    Private _VerticalAlignment As StringAlignment = StringAlignment.Far

    Private _DirectionAlignment As DirectionTextAlign = DirectionTextAlign.LeftToRight
    Private mFillColor As Color = Color.Transparent
    Private _DrawOffset As PointF = New PointF(0, 0)

    Public Property FillColor() As Color
        Get
            Return Me.Viewport.ConvertColor(Me.mFillColor)
        End Get
        Set(ByVal Value As Color)
            Me.mFillColor = Value
        End Set
    End Property

    Public Property Overline() As Boolean
        Get
            Return Me._Overline
        End Get
        Set(ByVal Value As Boolean)
            Me._Overline = Value
        End Set
    End Property

    Public Property LineWidth() As cLineWith
        Get
            Return Me._LineWidth
        End Get
        Set(ByVal Value As cLineWith)
            Me._LineWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike vp_LineBase there is no fallback here, so LineWidth must not be Nothing.
    ''' </summary>
    Protected ReadOnly Property CurrentLineWith() As Single
        Get
            If Me.Viewport.IsPrinting Then
                Return Me.LineWidth.Printer
            Else
                Return Me.LineWidth.Screen
            End If
        End Get
    End Property

    Public Property Font() As Font
        Get
            Return Me._Font
        End Get
        Set(ByVal Value As Font)
            Me._Font = Value
        End Set
    End Property

    Public Overrides Property Viewport() As vp_Viewport
        Get
            Return MyBase.Viewport
        End Get
        Set(ByVal Value As vp_Viewport)
            ' The handlers leave the previous viewport first, so setting the viewport again (as
            ' Add does) keeps one handler of each.
            If Not Me.Viewport Is Nothing Then
                RemoveHandler Me.Viewport.FontSize, AddressOf OnFontSize
                RemoveHandler Me.Viewport.FontChanged, AddressOf OnFontChanged
            End If
            MyBase.Viewport = Value
            If Not Me.Viewport Is Nothing Then
                AddHandler Me.Viewport.FontSize, AddressOf OnFontSize
                AddHandler Me.Viewport.FontChanged, AddressOf OnFontChanged
            End If
        End Set
    End Property

    Public Property DirectionAlignment() As DirectionTextAlign
        Get
            Return Me._DirectionAlignment
        End Get
        Set(ByVal Value As DirectionTextAlign)
            Me._DirectionAlignment = Value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return Me.Viewport.ConvertColor(Me._Color)
        End Get
        Set(ByVal Value As Color)
            Me._Color = Value
        End Set
    End Property

    Public Property DXFColor() As Byte
        Get
            Return Me._DXFColor
        End Get
        Set(ByVal Value As Byte)
            Me._DXFColor = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me.ContentText
        End Get
        Set(ByVal Value As String)
            Me.ContentText = Value
        End Set
    End Property

    Public Property DXFText() As String
        Get
            Return Me._DXFText
        End Get
        Set(ByVal Value As String)
            Me._DXFText = Value
        End Set
    End Property

    Public ReadOnly Property InsertPoint() As vp_Point
        Get
            Return Me._InsertPoint
        End Get
    End Property

    Public Property DrawOffset As PointF
        Get
            Return _DrawOffset
        End Get
        Set(value As PointF)
            _DrawOffset = value
        End Set
    End Property

    Public Property HorizontalAlignment() As StringAlignment
        Get
            Return Me._HorizontalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me._HorizontalAlignment = Value
        End Set
    End Property

    Public Property VerticalAlignment() As StringAlignment
        Get
            Return Me._VerticalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me._VerticalAlignment = Value
        End Set
    End Property

    Public Property Angle() As Double
        Get
            Return Me._Angle
        End Get
        Set(ByVal Value As Double)
            Me._Angle = Value
        End Set
    End Property

    Public Property Angle_DEG() As Double
        Get
            Return Me._Angle * 180.0 / PI
        End Get
        Set(ByVal Value As Double)
            Me._Angle = Value * PI / 180.0
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigns through the Viewport property so the font event handlers are attached.
    ''' </summary>
    Public Sub New(ByRef _Viewport As vp_Viewport)
		MyBase.New()
		Me.Viewport = _Viewport
    End Sub

    Public Overloads Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Text As String)
        Me.SetValue(X, Y, 0, Text)
        Me.SetMinMax()
    End Sub

    Public Overloads Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal Text As String)
        Me._InsertPoint.X = X
        Me._InsertPoint.Y = Y
        Me._InsertPoint.Z = Z
        Me.ContentText = Text
        ' DXFText starts as the displayed text. Set it afterwards to export a different string.
        Me.DXFText = Text
        Me.SetMinMax()
    End Sub

    Public Overloads Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Text As String, ByVal TextFont As Font)
        Call SetValue(X, Y, 0, Text, TextFont)
    End Sub

    Public Overloads Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal Text As String, ByVal TextFont As Font)
        Call SetValue(X, Y, Z, Text)
        ' The font is assigned after the position call, so TextFont replaces the current font.
        Me._Font = TextFont
    End Sub

    Public Function MeasureString(ByVal g As Graphics) As SizeF
        Return g.MeasureString(Me.ContentText, Me._Font)
    End Function

    ''' <summary>
    ''' Exchanges the two roles and mirrors Near and Far, e.g. (H Center, V Far) becomes (H Near, V
    ''' Center), and a second call gives back (Center, Far). Calling it twice therefore restores the
    ''' original pair.
    ''' </summary>
    Private Sub SwapHorizontalVerticalAlignment()
        Dim temp As StringAlignment

        temp = Me._VerticalAlignment
        Select Case Me._HorizontalAlignment
            Case StringAlignment.Far
                Me._VerticalAlignment = StringAlignment.Near
            Case StringAlignment.Near
                Me._VerticalAlignment = StringAlignment.Far
            Case StringAlignment.Center
                Me._VerticalAlignment = StringAlignment.Center
        End Select

        Select Case temp
            Case StringAlignment.Far
                Me._HorizontalAlignment = StringAlignment.Near
            Case StringAlignment.Near
                Me._HorizontalAlignment = StringAlignment.Far
            Case StringAlignment.Center
                Me._HorizontalAlignment = StringAlignment.Center
        End Select
    End Sub

    Public Overrides Sub Draw(ByRef g As Graphics)
        ' The size is measured before any transform is applied, and rt starts at the local origin,
        ' which is the frame that later hit tests use.
        Dim textSize As SizeF = g.MeasureString(Me.ContentText, Me._Font)
        Dim TextState As System.Drawing.Drawing2D.GraphicsState
        Dim rt As New RectangleF(0, 0, textSize.Width, textSize.Height)
        Me._TextRectangle = rt
        ' Saving here lets Restore at the end undo every translate and rotate below, so shapes
        ' drawn later are unaffected.
        TextState = g.Save()

        ' Fills the insert point's XDraw/YDraw, which the translation below reads.
        Me.Viewport.TransformPoint(Me._InsertPoint)

        g.TranslateTransform(Me._InsertPoint.XDraw + Me.DrawOffset.X, Me._InsertPoint.YDraw + Me.DrawOffset.Y)
        ' Order matters: translating to the insert point first and rotating second turns the text
        ' about the insert point rather than about the device origin.
        g.RotateTransform(CSng(-Me.Angle_DEG))


        If Me._DirectionAlignment = DirectionTextAlign.BottomToTop Then
            g.RotateTransform(-90)
        ElseIf Me._DirectionAlignment = DirectionTextAlign.TopToBottom Then
            g.RotateTransform(90)
        End If
        ' For vertical text the alignments are swapped for the offsets below and swapped back
        ' afterwards, which leaves the stored values unchanged.
        If Me._DirectionAlignment <> DirectionTextAlign.LeftToRight Then
            Me.SwapHorizontalVerticalAlignment()
        End If
        ' The offsets apply in the rotated frame. For a text 50 wide, Far shifts by -50 so the
        ' text ends at the insert point, and Center shifts by -25.
        Select Case Me._HorizontalAlignment
            Case StringAlignment.Center
                g.TranslateTransform(-textSize.Width / 2, 0)
            Case StringAlignment.Far
                g.TranslateTransform(-textSize.Width, 0)
        End Select
        Select Case Me._VerticalAlignment
            Case StringAlignment.Center
                g.TranslateTransform(0, -textSize.Height / 2)
            Case StringAlignment.Far
                g.TranslateTransform(0, -textSize.Height)
        End Select
        If Me._DirectionAlignment <> DirectionTextAlign.LeftToRight Then
            Me.SwapHorizontalVerticalAlignment()
        End If

        Try
            ' The fill is drawn first so the text lands on top of it.
            If mFillColor <> Color.Transparent Then
                Using fillBrush As New SolidBrush(Me.mFillColor)
                    g.FillRectangle(fillBrush, rt.Left, rt.Top, rt.Width, rt.Height)
                End Using
            End If

            Using textBrush As New SolidBrush(Me.Color)
                g.DrawString(Me.ContentText, Me._Font, textBrush, rt)
            End Using

            If Me._Overline Then
                Using overlinePen As New Pen(Me.Color, Me.CurrentLineWith)
                    g.DrawLine(overlinePen, rt.Left, rt.Top, rt.Left + rt.Width, rt.Top)
                End Using
            End If
            ' g.Transform returns a copy of the current matrix. Inverting it maps device points
            ' back into the text's local frame for IsMouseOver.
            Me._Matrix = g.Transform
            Me._Matrix.Invert()
        Catch
        End Try

        g.Restore(TextState)

    End Sub

    Public Overrides Sub DXF()
        Dim alignemnt As Byte
        Dim InsertY As Double
        Dim frmHeight As Double
        ' The height is a fixed 0.1 converted by LConv and scaled by the font size ratio, e.g.
        ' current 10 over base 8 multiplies it by 1.25.
        frmHeight = Me.Viewport.LConv(0.1)
        frmHeight *= Me.Viewport.CurrentFontSize / Me.Viewport.BaseFontSize

        ' Horizontal alignment maps to the codes 0, 1 and 2 for Near, Center and Far.
        Select Case Me._HorizontalAlignment
            Case StringAlignment.Near
                alignemnt = 0
            Case StringAlignment.Center
                alignemnt = 1
            Case StringAlignment.Far
                alignemnt = 2
        End Select

        ' Vertical alignment is not passed on. Instead, Y is lowered by the full or half scaled
        ' height for Near and Center, and kept as is for Far.
        Select Case Me._VerticalAlignment
            Case StringAlignment.Near
                InsertY = Me.Viewport.LConv(Me._InsertPoint.Y) - frmHeight * DXFFormat.TextHeightFactor
            Case StringAlignment.Center
                InsertY = Me.Viewport.LConv(Me._InsertPoint.Y) - (frmHeight / 2) * DXFFormat.TextHeightFactor
            Case StringAlignment.Far
                InsertY = Me.Viewport.LConv(Me._InsertPoint.Y)
        End Select

        Dim a As Double = Me.Angle_DEG
        ' Negative angles are moved into the range 0 to 360, e.g. -30 becomes 330.
        If a < 0 Then
            a += 360
        End If

        With Me.Viewport
            DXFFormat.Obj.DXF_Text(Me.DXFLayer, Me._DXFColor, .LConv(Me._InsertPoint.X), _
             InsertY, .LConv(Me._InsertPoint.Z), frmHeight, alignemnt, a, Me.DXFText)
        End With
    End Sub

    ''' <summary>
    ''' Each geometric change ends with SetMinMax, so the viewport's extents and Bounds follow the
    ''' moved insert point.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        Me._InsertPoint.X += dx
        Me._InsertPoint.Y += dy
        Me._InsertPoint.Z += dz
        Me.SetMinMax()
    End Sub

    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(Me._InsertPoint, DrivePoint, Angle)
        ' The label turns with the drive: the angle in degrees is added to the radian angle, e.g.
        ' 90 adds PI/2.
        Me._Angle += Angle * PI / 180.0
        Me.SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        ' Only the position is mirrored, and the text angle stays as it was.
        Geo.Mirror(Me._InsertPoint, BasisPoint, Angle)
        Me.SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        ' Hidden text updates neither the extents nor the bounds, here or in SetMinMax.
        If Me.Visible = True Then
            Me.SetMinMax()
        End If
    End Sub

    ''' <summary>
    ''' The text counts as a point, so its bounds are the insert point with zero width and height.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        Me.mBounds.X = Me._InsertPoint.X
        Me.mBounds.Y = Me._InsertPoint.Y
        Me.mBounds.Width = 0.0F
        Me.mBounds.Height = 0.0F
    End Sub

    Protected Overrides Sub SetMinMax()
        If Me.Visible Then
            Me.Viewport.MinMaxXY(Me._InsertPoint)
            Me.SetBounds()
        End If
    End Sub

    Private Sub OnFontSize(ByVal Sender As Object, ByVal deltaSize As Single)
        ' A delta under 0.001 resets the font to the viewport's base size. Otherwise the new size
        ' must lie in (0, 72], so 8 + 2 gives 10 while 71 + 2 is ignored.
        If System.Math.Abs(deltaSize) < 0.001 Then
            Me._Font = New Font(Me._Font.Name, Me.Viewport.BaseFontSize, Me._Font.Style)
        ElseIf Me._Font.Size + deltaSize > 0 And Me._Font.Size + deltaSize <= 72 Then
            Me._Font = New Font(Me._Font.Name, Me._Font.Size + deltaSize, Me._Font.Style)
        End If
    End Sub

    Private Sub OnFontChanged(ByVal Sender As Object, ByVal e As EventArgs)
        ' Replaces the label font with the viewport's font, which drops earlier size steps and
        ' highlight styles.
        Me._Font = Me.Viewport.Font
    End Sub

    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me._InsertPoint.X *= x
        Me._InsertPoint.Y *= y
        Me._InsertPoint.Z *= z
        Me.SetMinMax()
    End Sub

    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' Turns the absolute target into a delta, so the SetMinMax call inside Move runs as well.
        Me.Move(x - Me._InsertPoint.X, y - Me._InsertPoint.Y, z - Me._InsertPoint.Z)
    End Sub

    Public Overrides Function IsMouseOver(ByRef e As MouseEventArgs) As Boolean
        ' There is no matrix until Draw has run, so an undrawn text never reports mouse-over.
        If _Matrix Is Nothing Then
            Return False
        End If

        Dim pts As PointF() = {New PointF(e.Location.X, e.Location.Y)}
        ' The inverse matrix turns the mouse position into text-local coordinates, the same frame
        ' in which rt started at (0, 0).
        _Matrix.TransformPoints(pts)
        Return _TextRectangle.Contains(pts(0))
    End Function

    Public Overloads Overrides Sub DriveXYZ(ByVal DrivePoint As vp_Point, ByVal angleX As Double, ByVal angleY As Double, ByVal angleZ As Double)
        Call Geo.DrivePointXYZ_DEG(Me._InsertPoint, DrivePoint, angleX, angleY, angleZ)
    End Sub
End Class
