' Builds the plan view of a steel shear head as three filled rectangles forming a cross centred on
' the origin: a vertical bar t_HT wide and h tall, plus one arm t_HT thick on each side of it.
' Both classes use the same geometry and differ only in the profile type that setGraphic casts to.
' Each rectangle takes its fill from a ColorProxyController fetched from the service provider, and
' is bound one way to it when that service is present. All four opening queries return False, so
' neither class reports an opening.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Clipping
Imports SellaVia.Contracts
Imports SellaVia.Graphic2D
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Public Class SteelShearHeadDURA2DPlan
	Inherits ASteelShearHeadPlan

	Public Sub New(viewPort As vp_Viewport, serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
		MyBase.New(viewPort, serviceContainer, profile, uProfile)

	End Sub
	
	Public Sub New(viewPort As vp_Viewport, serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile, showDimensionLines As Boolean)
		MyBase.New(viewPort, serviceContainer, profile, uProfile, showDimensionLines)

	End Sub

	Protected Overrides Sub setGraphic(profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)

		' CType throws InvalidCastException if a profile of another type is passed in, so this
		' class must be built with a SteelShearHeadProfile_DURA.
		Dim p = CType(profile, SteelShearHeadProfile_DURA)
		Dim a = p.A.Value(m_measurementUnit)
		Dim t_HT = p.t_HT.Value(m_measurementUnit)
		Dim b_UNP = p.b_UNP.Value(m_measurementUnit)
		' h is the extent of the cross: A less one b_UNP at each side. For example, A = 300 and
		' b_UNP = 50 give h = 200.
		Dim h = a - b_UNP * 2.0


		Dim Color = m_serviceProvider.GetService(Of ColorProxyController)()

		Dim rBOX1 As New vp_Rectangle
		Add(rBOX1)

		' Without a ColorProxyController the rectangle keeps its default fill and no binding is
		' registered.
		If Not ReferenceEquals(Color, Nothing) Then
			rBOX1.FillColor = Color.SteelShearHeadColor

			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX1.FillColor, Nothing)
		End If


		' The vertical bar is centred on x = 0 and spans y from -h/2 to h/2.
		Dim startX As Double
		startX = -t_HT / 2.0
		rBOX1.SetValue(startX, -h / 2.0, startX + t_HT, h / 2.0)


		' Each arm takes half of what the bar leaves of h. With h = 200 and t_HT = 20, b_BOX = 90.
		Dim b_BOX As Double = (h - t_HT) / 2.0

		Dim rBOX2 As New vp_Rectangle
		Add(rBOX2)
		If Not ReferenceEquals(Color, Nothing) Then
			rBOX2.FillColor = Color.SteelShearHeadColor
			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX2.FillColor, Nothing)
		End If
		' The arm is first built centred on the origin and then shifted so that its inner edge
		' touches the bar.
		rBOX2.SetValue(-b_BOX / 2.0, -t_HT / 2.0, b_BOX / 2.0, t_HT / 2.0)

		' The shift is half the arm plus half the bar. With b_BOX = 90 and t_HT = 20, the left arm
		' spans x from -100 to -10, so the cross is h wide as well as h tall.
		rBOX2.Move(-(b_BOX + t_HT) / 2.0, 0.0)

		Dim rBOX3 As New vp_Rectangle
		Add(rBOX3)
		If Not ReferenceEquals(Color, Nothing) Then
			rBOX3.FillColor = Color.SteelShearHeadColor
			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX3.FillColor, Nothing)
		End If
		rBOX3.SetValue(-b_BOX / 2.0, -t_HT / 2.0, b_BOX / 2.0, t_HT / 2.0)

		rBOX3.Move((b_BOX + t_HT) / 2.0, 0.0)

	End Sub

	''' <summary>
	''' No opening is reported on any side, and r and p are left as the caller passed them.
	''' </summary>
	Protected Overrides Function tryGetOpeningDataBottom(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataLeft(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataRight(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataTop(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function
End Class

''' <summary>
''' Draws the same cross as the DURA plan, with its dimensions read from a
''' SteelShearHeadProfile_HSP.
''' </summary>
Public Class SteelShearHeadHSP2DPlan
	Inherits ASteelShearHeadPlan

	Public Sub New(viewPort As vp_Viewport, serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
		MyBase.New(viewPort, serviceContainer, profile, uProfile)
	End Sub

	Public Sub New(viewPort As vp_Viewport, serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile, showDimensionLines As Boolean)
		MyBase.New(viewPort, serviceContainer, profile, uProfile, showDimensionLines)

	End Sub

	Protected Overrides Sub setGraphic(profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)

		' A profile of any other type makes CType throw InvalidCastException.
		Dim p = CType(profile, SteelShearHeadProfile_HSP)
		Dim a = p.A.Value(m_measurementUnit)
		Dim t_HT = p.t_HT.Value(m_measurementUnit)
		Dim b_UNP = p.b_UNP.Value(m_measurementUnit)
		Dim h = a - b_UNP * 2.0


		Dim Color = m_serviceProvider.GetService(Of ColorProxyController)()

		Dim rBOX1 As New vp_Rectangle
		Add(rBOX1)

		If Not ReferenceEquals(Color, Nothing) Then
			rBOX1.FillColor = Color.SteelShearHeadColor

			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX1.FillColor, Nothing)
		End If


		Dim startX As Double
		startX = -t_HT / 2.0
		rBOX1.SetValue(startX, -h / 2.0, startX + t_HT, h / 2.0)


		' Arm length and placement match the DURA plan, and the arms reach ±h/2, so the outline is
		' square.
		Dim b_BOX As Double = (h - t_HT) / 2.0

		Dim rBOX2 As New vp_Rectangle
		Add(rBOX2)
		If Not ReferenceEquals(Color, Nothing) Then
			rBOX2.FillColor = Color.SteelShearHeadColor
			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX2.FillColor, Nothing)
		End If
		rBOX2.SetValue(-b_BOX / 2.0, -t_HT / 2.0, b_BOX / 2.0, t_HT / 2.0)

		rBOX2.Move(-(b_BOX + t_HT) / 2.0, 0.0)

		Dim rBOX3 As New vp_Rectangle
		Add(rBOX3)
		If Not ReferenceEquals(Color, Nothing) Then
			rBOX3.FillColor = Color.SteelShearHeadColor
			m_bindings.AddOneWay(Function() Color.SteelShearHeadColor, Function() rBOX3.FillColor, Nothing)
		End If
		rBOX3.SetValue(-b_BOX / 2.0, -t_HT / 2.0, b_BOX / 2.0, t_HT / 2.0)

		rBOX3.Move((b_BOX + t_HT) / 2.0, 0.0)

	End Sub

	''' <summary>
	''' Every side returns False, so this head contributes no opening data.
	''' </summary>
	Protected Overrides Function tryGetOpeningDataBottom(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataLeft(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataRight(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function

	Protected Overrides Function tryGetOpeningDataTop(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
		Return False
	End Function
End Class
