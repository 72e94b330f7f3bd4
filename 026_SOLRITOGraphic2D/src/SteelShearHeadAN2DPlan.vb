' Fills the central E by E opening of the base shear head frame with a plus-shaped cross. The
' cross has thickness D1 and arms reaching the opening's edges, all coloured like the frame. Every
' opening hook returns False, so AddOpenings never draws openings for this picture.
Imports ASFrame.Extensions
Imports Pririra.Graphic2D
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Clipping
Imports SellaVia.Graphic2D
Imports SellaVia.ViewGraphic

Public Class SteelShearHeadAN2DPlan
    Inherits ASteelShearHeadPlan

#Region "Ctor"

    Public Sub New(
        viewPort As vp_Viewport,
        serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile)

        MyBase.New(viewPort, serviceContainer, profile, uProfile)

    End Sub

    Public Sub New(
        viewPort As vp_Viewport,
        serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile,
        showDimensionLines As Boolean)

        MyBase.New(viewPort, serviceContainer, profile, uProfile, showDimensionLines)

    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub setGraphic(
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile)

        Dim width As Double
        Dim height As Double
        Dim b As Double


        width = profile.A.Value(m_measurementUnit)
        height = profile.E.Value(m_measurementUnit)
        ' b, read from D1, is the thickness of both bars of the cross.
        b = profile.D1.Value(m_measurementUnit)

        Dim m_proxyController As ColorProxyController

        m_proxyController = m_serviceProvider.GetService(Of ColorProxyController)()

        Dim c1 As New vp_Rectangle
        Add(c1)

        If Not m_proxyController Is Nothing Then
            c1.FillColor = m_proxyController.SteelShearHeadColor

            ' The binding keeps this bar's fill tracking SteelShearHeadColor, as the base frame
            ' rectangles do.
            m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() c1.FillColor
            )
        End If

        ' c1 is the full-height vertical bar, b wide and E tall, centred on the origin.
        c1.SetValue(-b / 2.0, -height / 2.0, b / 2.0, height / 2.0)

        Dim rL As Double

        ' rL is the length of each horizontal arm outside the vertical bar; e.g. E = 10, b = 2
        ' gives rL = 4.
        rL = (height - b) / 2.0

        Dim c2 As New vp_Rectangle
        Add(c2)

        If Not m_proxyController Is Nothing Then
            c2.FillColor = m_proxyController.SteelShearHeadColor

            m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() c2.FillColor
            )
        End If

        c2.SetValue(-rL / 2.0, -b / 2.0, rL / 2.0, b / 2.0)
        ' The shift of (rL + b) / 2 puts the arm flush against c1; with E = 10, b = 2 its centre
        ' is at -3 and it spans -5..-1.
        c2.Move(-((rL + b) / 2.0), 0.0)

        Dim c3 As New vp_Rectangle
        Add(c3)

        If Not m_proxyController Is Nothing Then
            c3.FillColor = m_proxyController.SteelShearHeadColor

            m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() c3.FillColor
            )
        End If

        c3.SetValue(-rL / 2.0, -b / 2.0, rL / 2.0, b / 2.0)
        ' c3 mirrors c2 to the right, so the two arms and c1 together span the full opening width
        ' E.
        c3.Move(((rL + b) / 2.0), 0.0)

    End Sub

    ''' <summary>
    ''' All four side hooks return False without setting r or p, so this picture never shows
    ''' openings whatever the position's flags say.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataBottom(
        position As HDBPosition,
        ByRef r As Double,
        ByRef p As vp_Point) As Boolean

        Return False

    End Function

    Protected Overrides Function tryGetOpeningDataLeft(
        position As HDBPosition,
        ByRef r As Double,
        ByRef p As vp_Point) As Boolean

        Return False

    End Function

    Protected Overrides Function tryGetOpeningDataRight(
        position As HDBPosition,
        ByRef r As Double,
        ByRef p As vp_Point) As Boolean

        Return False

    End Function

    Protected Overrides Function tryGetOpeningDataTop(
        position As HDBPosition,
        ByRef r As Double,
        ByRef p As vp_Point) As Boolean

        Return False

    End Function

#End Region

End Class
