' Two abstract drawing bases hold the pen and fill settings that concrete shapes share.
' vp_LineBase keeps the line colour, the dash style and pattern, a screen/printer width pair, a
' DXF colour index and an alpha byte, and vp_AreaBasis adds a fill colour. Colours are stored raw
' and pass through the viewport's ConvertColor when read, so Viewport must be set before any
' colour getter runs.
Imports System.Drawing.Printing
Imports System.Math
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports SellaVia.Common
Imports SellaVia.Common.Geo
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

<Serializable()> _
Public MustInherit Class vp_LineBase
	Inherits vp_ViewBase

	Private mLineColor As Color
	Private mLineStyle As DashStyle
	Private mLineWidth As New cLineWith
	Private mDXFColor As Byte
	Private mTransparent As Byte
	''' <summary>
	''' Starts as an empty array rather than Nothing, so readers can take its Length without a null
	''' check.
	''' </summary>
	Private mDashPattern As Single() = New Single(-1) {}

	Public Sub New()
		MyBase.New()
		Me.mLineColor = Color.Black
		Me.mDXFColor = 7
		Me.mTransparent = 255
	End Sub

	Public Property LineColor() As Color
		Get
			Return Me.Viewport.ConvertColor(Me.mLineColor)
		End Get
		Set(ByVal Value As Color)
			Me.mLineColor = Value
		End Set
	End Property

	Public Property LineWidth() As cLineWith
		Get
			Return Me.mLineWidth
		End Get
		Set(ByVal Value As cLineWith)
			Me.mLineWidth = Value
		End Set
	End Property

	''' <summary>
	''' Falls back to 0.1 when no width object is set. Otherwise it returns the printer width while
	''' the viewport prints and the screen width the rest of the time, e.g. 0.2 and 1 for a fresh
	''' cLineWith.
	''' </summary>
	Protected ReadOnly Property CurrentLineWith() As Single
		Get
			If Me.LineWidth Is Nothing Then
				Return 0.1
			Else
				If Me.Viewport.IsPrinting Then
					Return Me.LineWidth.Printer
				Else
					Return Me.LineWidth.Screen
				End If
			End If
		End Get
	End Property

	Public Property LineStyle() As DashStyle
		Get
			Return Me.mLineStyle
		End Get
		Set(ByVal Value As DashStyle)
			Me.mLineStyle = Value
		End Set
	End Property

	Public Property DXFColor() As Byte
		Get
			Return Me.mDXFColor
		End Get
		Set(ByVal Value As Byte)
			Me.mDXFColor = Value
		End Set
	End Property

	Public Property LineDashPattern() As Single()
		Get
			Return Me.mDashPattern
		End Get
		Set(ByVal Value As Single())
			Me.mDashPattern = Value
		End Set
	End Property

	Public Property Transparent() As Byte
		Get
			Return Me.mTransparent
		End Get
		Set(ByVal Value As Byte)
			Me.mTransparent = Value
		End Set
	End Property
	
	''' <summary>
	''' Writes into the current cLineWith instance, so every shape given that same instance through
	''' the LineWidth setter changes too.
	''' </summary>
	Public Sub SetLineWidth(ByVal ScreenWidth As Single, ByVal PrinterWidth As Single)
        Me.LineWidth.Screen = ScreenWidth
        Me.LineWidth.Printer = PrinterWidth
    End Sub
	
End Class

<Serializable()> _
Public MustInherit Class vp_AreaBasis
	Inherits vp_LineBase

	Private mFillColor As Color = Color.Transparent

	Public Property FillColor() As Color
		Get
			Return Me.Viewport.ConvertColor(Me.mFillColor)
		End Get
		Set(ByVal Value As Color)
			Me.mFillColor = Value
		End Set
	End Property

	Protected ReadOnly Property GetFillColor() As Color
		Get
			Dim tmp As Color
			' In fax mode any fill that converts to a colour other than transparent becomes white,
			' and a transparent fill stays transparent.
			If Me.Viewport.OptimizedForFax Then
				If Me.FillColor <> Color.Transparent Then
					tmp = Color.White
				Else
					tmp = Color.Transparent
				End If
			Else
				tmp = Me.Viewport.ConvertColor(Me.mFillColor)
			End If
			Return tmp
		End Get
	End Property

	Public Sub New()
		MyBase.New()
	End Sub

End Class
