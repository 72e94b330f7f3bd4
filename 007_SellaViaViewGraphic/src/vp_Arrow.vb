' Draws a labelled arrow made of the three lines of the base arrow plus a vp_Text child placed at
' the end of the shaft. The seven-argument SetValue lays the arrow out horizontally and chooses
' either the caption or the two numbers as the label, following the viewport's text portrayal. It
' then drives everything into its final position. The IEditable members register the arrow with
' the viewport for clicks and hover, hit-test only its label, and restyle that label on highlight.
Imports System.Math
Imports SellaVia.Common.Geo

<Serializable> _
Public Class vp_Arrow
	Inherits SellaVia.ViewGraphic.vp_SimpleArrow
	Implements SellaVia.IEditable

    Private _Text_String As String
    Private _Text_Number As String
    Private _DLText As vp_Text

	Private _NullValueVisibility As Boolean = False

    Public Overloads ReadOnly Property Text() As vp_Text
        Get
            Return Me._DLText
        End Get
    End Property

	Public Property NullValueVisibility() As Boolean
		Get
			Return Me._NullValueVisibility
		End Get
		Set(ByVal Value As Boolean)
			Me._NullValueVisibility = Value
		End Set
	End Property

    Public Sub New(ByRef viewport As vp_Viewport)
        MyBase.New(viewport)
        Me._DLText = New vp_Text()
		Me.Add(Me._DLText)
        Me._DLText.DXFColor = 7
    End Sub

    Public Overrides Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal Lenght As Double, ByVal Angle As Double)
        MyBase.SetValue(AX, AY, Lenght, Angle)
        ' Keeps the label at the shaft's end but with empty text, since this overload carries no
        ' caption.
        Me._DLText.SetValue(Me.Line(0).EndPoint.X, Me.Line(0).EndPoint.Y, "", Me.Viewport.Font)
    End Sub

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal Lenght As Double, ByVal Angle As Double, ByVal Text As String, ByVal Number1 As Double, ByVal Number2 As Double)
        Dim TL, SL As Double
        TL = System.Math.Abs(Lenght)
        ' Example: Lenght -10 with a HeadFactor of 0.1 gives TL 10 and SL 1, so the head lines run
        ' from (AX, AY) to (AX+2, AY-1) and (AX+2, AY+1), which places the head at the start
        ' point.
        SL = TL * Me.HeadFactor
        Me._Text_String = Text
		' N1 keeps one decimal and uses the current culture's group separator, e.g. 1234.56 and 3
		' give "1,234.6 / 3.0" in an English culture.
		Me._Text_Number = String.Format("{0} / {1}", Number1.ToString("N1"), Number2.ToString("N1"))
        Me.Line(0).SetValue(AX, AY, AX + TL, AY)
        Me.Line(1).SetValue(AX, AY, AX + 2 * SL, AY - SL)
        Me.Line(2).SetValue(AX, AY, AX + 2 * SL, AY + SL)
        Dim sTextShow As String

        If Me.Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
            sTextShow = Me._Text_Number
        Else
            sTextShow = Me._Text_String
        End If

        Me._DLText.SetValue(Me.Line(0).EndPoint.X, Me.Line(0).EndPoint.Y, sTextShow, Me.Viewport.Font)
        ' The label angle is stored in radians, with the sign reversed relative to the degree
        ' argument.
        Me._DLText.Angle = -Angle * System.Math.PI / 180.0

        If Lenght < 0 Then
            MyBase.Drive(Me.Line(0).StartPoint, 180)
            MyBase.Move(TL, 0)
            MyBase.Drive(Me.Line(0).EndPoint, Angle)
        Else
            MyBase.Drive(Me.Line(0).StartPoint, Angle)
        End If

		' Hidden when both numbers are practically zero (|Number1| + |Number2| <= 0.001, e.g. 0
		' and 0.0005), unless NullValueVisibility is set.
		Me.Visible = System.Math.Abs(Number1) + System.Math.Abs(Number2) > 0.001 Or Me.NullValueVisibility
	End Sub

#Region " IEditable "
	
	Private _allowHightlighting As Boolean = True
	Private _allowMouseOver As Boolean = False
	Private _allowMouseClick As Boolean = False
	Private _ID As String = String.Empty

#Region " Props "
	
	'Gibt an in wie weit editiert werden kann, das heisst Verschieben der gesamten Graphik
	Public Property allowEdit() As Boolean Implements IEditable.allowEdit
		Get
			' Editing is tied to click handling, so reading or setting allowEdit reads or sets
			' allowMouseClick.
			Return Me.allowMouseClick
		End Get
		Set
			Me.allowMouseClick = value
		End Set
	End Property
	
	Public Property allowMouseClick() As Boolean Implements IEditable.allowMouseClick
		Get
			Return Me._allowMouseClick
		End Get
		Set
			' The viewport registration runs only when the value really changes, so setting the
			' same value twice neither adds nor removes the handler a second time.
			If _allowMouseClick<>value Then
				Me._allowMouseClick = value
				If _allowMouseClick Then
					Me.Viewport.Add(DirectCast(Me, IMouseClickHandler))
				Else
					Me.Viewport.Remove(DirectCast(Me, IMouseClickHandler))
				End If
			End If
		End Set
	End Property
	
	Public Property allowHightlighting() As Boolean Implements IEditable.allowHightlighting
		Get
			Return Me._allowHightlighting
		End Get
		Set
			Me._allowHightlighting = value
		End Set
	End Property
	
	Public Property allowMouseOver() As Boolean Implements IEditable.allowMouseOver
		Get
			Return Me._allowMouseOver
		End Get
		Set
			If _allowMouseOver<>value Then
				Me._allowMouseOver = value
				If Me._allowMouseOver Then
					Me.Viewport.Add(DirectCast(Me, IMouseOverHandler))
				Else
					Me.Viewport.Remove(DirectCast(Me, IMouseOverHandler))
				End If
			End If
		End Set
	End Property
	
	Public Property ID() As String Implements IEditable.ID
		Get
			Return Me._ID
		End Get
		Set
			Me._ID = value
		End Set
	End Property
	Public Function MouseOver(e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IEditable.MouseOver
		' Only the label is hit-tested, so hovering over the lines alone reports False. The result
		' also stays False until the label has been drawn once.
		Return _DLText.IsMouseOver(e)
	End Function
	
	Public Sub SetHightLighting(g As System.Drawing.Graphics, hightLighting As Boolean) Implements IEditable.SetHightLighting
		If hightLighting Then
			Me._DLText.Color = System.Drawing.Color.Blue
			' New Font(font, style) replaces the style outright, so highlighting gives a plain
			' underline and un-highlighting drops any bold or italic the label had.
			Me._DLText.Font = New System.Drawing.Font(Me._DLText.Font, System.Drawing.FontStyle.Underline)
		Else
			Me._DLText.Color = System.Drawing.Color.Black
			Me._DLText.Font = New System.Drawing.Font(Me._DLText.Font, System.Drawing.FontStyle.Regular)
		End If
		' The whole arrow is redrawn on g at once to show the new label style.
		Me.Draw(g)
	End Sub
#End Region
	
	''' <summary>
	''' Shadows the base Tag only to bind it to IEditable.Tag, and the value is still stored in
	''' vp_ViewBase.
	''' </summary>
	Public Shadows Property Tag() As Object Implements IEditable.Tag
		Get
			Return MyBase.Tag
		End Get
		Set
			MyBase.Tag = value
		End Set
	End Property
#End Region
	
End Class
