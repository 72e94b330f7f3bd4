' Draws the plan view of a steel shear head for a viewport, with colours taken from an optional
' ColorProxyController service. A constructor runs init, which rebuilds the picture as four filled
' rectangles. They form a square frame of side A with a central square opening of side E. It then
' calls the subclass's setGraphic for the inner shapes and fits the bounds. The five-argument
' constructor can also stack two dimension lines above the drawing. AddOpenings later replaces any
' SteelShearHeadOpening children, asking the subclass, for each side flagged on the position,
' whether and where an opening goes.
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Graphic2D
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

Public MustInherit Class ASteelShearHeadPlan
    Inherits AbstractBindingPartPicture

#Region "Protected"

    ''' <summary>
    ''' Every profile and column length is read in centimetres, so all drawing coordinates below are
    ''' centimetre values.
    ''' </summary>
    Protected ReadOnly m_measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    ''' <summary>
    ''' The dimension lines stay Nothing unless dimension lines were requested and a profile was
    ''' given.
    ''' </summary>
    Protected m_dimLineA As vp_Dimensional_Line
    Protected m_dimLineE As vp_Dimensional_Line

    ''' <summary>
    ''' Called by init after the frame rectangles are added and before SetBounds, so shapes added
    ''' here count toward the bounds.
    ''' </summary>
    Protected MustOverride Sub setGraphic(
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile)

    ''' <summary>
    ''' Each side hook returns True and fills r and p for AddOpenings to draw an opening there;
    ''' returning False leaves that side without one.
    ''' </summary>
    Protected MustOverride Function tryGetOpeningDataTop(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
    Protected MustOverride Function tryGetOpeningDataLeft(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
    Protected MustOverride Function tryGetOpeningDataBottom(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
    Protected MustOverride Function tryGetOpeningDataRight(position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean

#End Region

#Region "Ctor"

    Public Sub New(
        ByVal viewPort As vp_Viewport,
        ByVal serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile)

        MyBase.New(viewPort, serviceContainer)

        init(serviceContainer, profile, uProfile)

    End Sub

    Public Sub New(
        ByVal viewPort As vp_Viewport,
        ByVal serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile,
        showDimensionLines As Boolean)

        MyBase.New(viewPort, serviceContainer)

        init(serviceContainer, profile, uProfile, showDimensionLines)

    End Sub

#End Region

#Region "Methods"

    Protected Overridable Sub init(
        serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile)

        ' Children are removed first, so running init again rebuilds the picture instead of
        ' stacking shapes on the old ones.
        Me.Clear()

        Dim m_proxyController As ColorProxyController

        m_proxyController = m_serviceProvider.GetService(Of ColorProxyController)()

        ' If the viewport, profile or uProfile is missing, the picture stays empty and setGraphic
        ' is not called.
        If Not Viewport Is Nothing AndAlso
            Not profile Is Nothing AndAlso
            Not uProfile Is Nothing Then

            Dim width As Double
            Dim height As Double

            Dim d1 As Double
            Dim d2 As Double

            width = profile.A.Value(m_measurementUnit)
            height = profile.E.Value(m_measurementUnit)

            ' The frame is split into four d1 by d2 rectangles in a pinwheel; e.g. A = 30, E = 10
            ' gives d1 = 10, d2 = 20, and the hole left between them is d2 - d1 = E wide.
            d1 = (width - height) / 2.0
            d2 = width - d1

            Dim leftTop As New vp_Rectangle
            Add(leftTop)

            If Not m_proxyController Is Nothing Then
                leftTop.FillColor = m_proxyController.SteelShearHeadColor

                ' The one-way binding keeps the fill following later changes of
                ' SteelShearHeadColor; without a controller the rectangle keeps its default fill
                ' and has no binding.
                m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() leftTop.FillColor
                )
            End If

            ' The rectangle is sized around the origin and then shifted; with A = 30, E = 10 it
            ' spans x -15..-5, y -15..5, one side strip of the 30 by 30 outline.
            leftTop.SetValue(-d1 / 2.0, -d2 / 2.0, d1 / 2.0, d2 / 2.0)
            leftTop.Move(-(Math.Abs(width - d1) / 2.0), -d1 / 2.0)

            Dim rightTop As New vp_Rectangle
            Add(rightTop)

            If Not m_proxyController Is Nothing Then
                rightTop.FillColor = m_proxyController.SteelShearHeadColor

                m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() rightTop.FillColor
                )
            End If

            ' This piece lies across the long way (d2 by d1), so the four pieces interlock around
            ' the central E by E opening.
            rightTop.SetValue(-d2 / 2, -d1 / 2, d2 / 2, d1 / 2)
            rightTop.Move(d1 / 2, -(Math.Abs(width - d1) / 2.0))

            Dim leftBottom As New vp_Rectangle
            Add(leftBottom)

            If Not m_proxyController Is Nothing Then
                leftBottom.FillColor = m_proxyController.SteelShearHeadColor

                m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() leftBottom.FillColor
                )
            End If

            leftBottom.SetValue(-d1 / 2, -d2 / 2, d1 / 2, d2 / 2)
            leftBottom.Move((Math.Abs(width - d1) / 2.0), d1 / 2)

            Dim rightBottom As New vp_Rectangle
            Add(rightBottom)

            If Not m_proxyController Is Nothing Then
                rightBottom.FillColor = m_proxyController.SteelShearHeadColor

                m_bindings.AddOneWay(
                Function() m_proxyController.SteelShearHeadColor,
                Function() rightBottom.FillColor
                )
            End If

            rightBottom.SetValue(-d2 / 2, -d1 / 2, d2 / 2, d1 / 2)
            rightBottom.Move(-d1 / 2, (Math.Abs(width - d1) / 2.0))

            ' SetBounds runs last so the bounds include the subclass shapes.
            setGraphic(profile, uProfile)
            SetBounds()

        End If

    End Sub

    Protected Overridable Sub init(
        serviceContainer As IApplicationService,
        profile As SteelShearHeadProfile,
        uProfile As SteelShearHeadUProfile,
        showDimensionLines As Boolean)

        init(serviceContainer, profile, uProfile)

        ' Only the profile is checked here; the base init has already returned without drawing if
        ' the viewport or uProfile was missing.
        If showDimensionLines AndAlso Not profile Is Nothing Then

            Dim width As Double
            Dim height As Double

            width = profile.A.Value(m_measurementUnit)
            height = profile.E.Value(m_measurementUnit)

            Dim proxyController As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()

            m_dimLineE = New vp_Dimensional_Line(Viewport)

            If Not proxyController Is Nothing Then
                m_dimLineE.LineColor = proxyController.DimensionLineColor

                m_bindings.AddOneWay(
                    Function() proxyController.DimensionLineColor,
                    Function() m_dimLineE.LineColor
                )
            End If

            Add(m_dimLineE)

            ' The E line is placed at the top of the bounds just computed for the drawing,
            ' spanning the central opening width.
            m_dimLineE.SetValue(-height / 2, Bounds.Top, height / 2, Bounds.Top, "E = ")

            m_dimLineA = New vp_Dimensional_Line(Viewport)

            If Not proxyController Is Nothing Then
                m_dimLineA.LineColor = proxyController.DimensionLineColor

                m_bindings.AddOneWay(
                    Function() proxyController.DimensionLineColor,
                    Function() m_dimLineA.LineColor
                )
            End If

            Add(m_dimLineA)

            ' The A line is moved by the height of the E line so the two lines stack instead of
            ' overlapping.
            m_dimLineA.SetValue(-width / 2, Bounds.Top - m_dimLineE.Height, width / 2, Bounds.Top - m_dimLineE.Height, "A = ")

            ' Bounds are recomputed so they take in the dimension lines.
            SetBounds()

        End If

    End Sub

    Protected Function getColumnWidth(position As HDBPosition) As Double

        Return position.Geometry.Column.a(m_measurementUnit)

    End Function

    ''' <summary>
    ''' Which column side is returned depends on UnitCase; cases outside the listed values give 0.
    ''' </summary>
    Protected Function getColumnHeight(position As HDBPosition) As Double

        Dim value As Double

        Select Case position.Common.UnitCase

            Case 1, 2, 3, 4, 10
                value = position.Geometry.Column.b(m_measurementUnit)

            Case 5, 6, 7
                value = position.Geometry.Column.a(m_measurementUnit)

            Case Else
                value = 0.0

        End Select

        Return value

    End Function

    Protected Sub addOpening(r As Double, p As vp_Point)

        Add(New SteelShearHeadOpening(Viewport, r, p))

    End Sub

    Public Sub AddOpenings(position As HDBPosition)

        Dim r As Double

        If Not position Is Nothing Then

            ' Earlier openings are removed first, so calling this again replaces them instead of
            ' adding duplicates.
            Clear(Of SteelShearHeadOpening)()

            ' r and p are shared by all four sides; each hook that returns True overwrites them
            ' before addOpening uses them.
            Dim p As vp_Point = Nothing

            If position.StealShearHead.IsOpeningTop Then
                If tryGetOpeningDataTop(position, r, p) Then
                    addOpening(r, p)
                End If
            End If

            If position.StealShearHead.IsOpeningBottom Then
                If tryGetOpeningDataBottom(position, r, p) Then
                    addOpening(r, p)
                End If
            End If

            If position.StealShearHead.IsOpeningLeft Then
                If tryGetOpeningDataLeft(position, r, p) Then
                    addOpening(r, p)
                End If
            End If

            If position.StealShearHead.IsOpeningRight Then
                If tryGetOpeningDataRight(position, r, p) Then
                    addOpening(r, p)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Removes every child of type T, leaving the other shapes in place.
    ''' </summary>
    Protected Overloads Sub Clear(Of T As vp_ViewBase)()

        For Each item As vp_ViewBase In Collection
            If TypeOf item Is T Then
                Remove(item)
            End If
        Next

    End Sub

#End Region

End Class
