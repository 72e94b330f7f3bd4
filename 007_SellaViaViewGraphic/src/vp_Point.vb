' Holds one model coordinate (X, Y, Z) together with its device position XDraw/YDraw, which
' vp_Text.Draw reads after Viewport.TransformPoint has filled it.
Imports System.ComponentModel

<Serializable> _
<DebuggerDisplay("x = {X} y = {Y} z = {Z}"), TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class vp_Point

	Private m_X As Double = 0
	Private m_Y As Double = 0
	Private m_Z As Double = 0

	''' <summary>
	''' Device coordinates, which stay 0 until the point is transformed.
	''' </summary>
	Private m_XDraw As Single = 0
	Private m_YDraw As Single = 0

	Public Property X() As Double
		Get
			Return Me.m_X
		End Get
		Set(ByVal Value As Double)
			Me.m_X = Value
		End Set
	End Property

	Public Property Y() As Double
		Get
			Return Me.m_Y
		End Get
		Set(ByVal Value As Double)
			Me.m_Y = Value
		End Set
	End Property

	Public Property Z() As Double
		Get
			Return Me.m_Z
		End Get
		Set(ByVal Value As Double)
			Me.m_Z = Value
		End Set
	End Property

	Public Property XDraw() As Single
		Get
			Return Me.m_XDraw
		End Get
		Set(ByVal Value As Single)
			Me.m_XDraw = Value
		End Set
	End Property

	Public Property YDraw() As Single
		Get
			Return Me.m_YDraw
		End Get
		Set(ByVal Value As Single)
			Me.m_YDraw = Value
		End Set
	End Property

	Public Sub New()
		Me.m_X = 0
		Me.m_Y = 0
		Me.m_Z = 0
	End Sub

	Public Sub New(ByVal X As Double, ByVal Y As Double)
		Me.m_X = X
		Me.m_Y = Y
		Me.m_Z = 0
	End Sub

	Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
		Me.m_X = X
		Me.m_Y = Y
		Me.m_Z = Z
	End Sub
	
	Public Overrides Function toString() As String
		' The 0.00# format gives two to three decimals, e.g. 1.5 as "1.50" and 2.125 as "2.125".
		Return String.Format("x = {0:0.00#}; y = {1:0.00#}; z = {2:0.00#}; XDraw = {3:0.00#}, YDraw = {4:0.00#}", m_X, m_Y, m_Z, m_XDraw, m_YDraw)
	End Function
	
	Public Function Clone() As vp_Point
		' Every field is a value type, so the memberwise copy is fully independent of the source.
		Clone = DirectCast(Me.MemberwiseClone(), vp_Point)
	End Function
End Class
