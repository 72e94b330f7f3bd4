' Draws a steel shear head in plan as eight filled rectangles, and reports where circular openings
' sit next to a column. setGraphic reads the profile dimensions, builds the rectangles and stores
' half of B as the opening radius. The four tryGetOpeningData functions later read that radius, so
' setGraphic must run before them. Each rectangle's fill follows the ColorProxyController colour
' when that service is available.
Imports ASFrame.Extensions
Imports Contracts = SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Log
Imports Project = SOLRITO.Project
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SellaVia.ViewGraphic
Imports System.Drawing
Public Class SteelShearHeadDN2DPlan
    Inherits ASteelShearHeadPlan

    ''' <summary>
    ''' Radius handed out by the opening functions. It is set to half of profile B in setGraphic and
    ''' stays 0 until then.
    ''' </summary>
    Private m_openingRadius As Double

#Region "Constructors"
    Public Sub New(viewPort As vp_Viewport, serviceContainer As Contracts.IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
        MyBase.New(viewPort, serviceContainer, profile, uProfile)

    End Sub
    Public Sub New(viewPort As vp_Viewport, serviceContainer As Contracts.IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile, showDimensionLines As Boolean)
        MyBase.New(viewPort, serviceContainer, profile, uProfile, showDimensionLines)


    End Sub
#End Region

#Region "ASteelShearHeadPlan implementation"

    ''' <summary>
    ''' Builds a hash-shaped figure centred on the origin around a central w by w gap. Two vertical
    ''' strips, mu thick and t long, sit at either side of the gap. Two horizontal strips, each
    ''' split into three pieces so they never overlap the vertical ones, cross above and below the
    ''' gap.
    ''' </summary>
    Protected Overrides Sub setGraphic(profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
        Linear.Create(200, Linear.mm)
        Dim w As Double = profile.B.Value(Me.m_measurementUnit)
        Dim wDummy = profile.A.Value(Me.m_measurementUnit)
        Dim tDummy = profile.E.Value(Me.m_measurementUnit)
        Dim muDummy = profile.D1.Value(Me.m_measurementUnit)
        Dim proxy = Me.m_serviceProvider.GetService(Of ColorProxyController)()
        ' The opening diameter equals the gap width B.
        Me.m_openingRadius = w / 2.0
        Dim areaPart As vp_Rectangle
        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        ' When the colour service exists, the fill starts at the shear head colour, and a one-way
        ' binding keeps it following later colour changes. Without the service, the default fill
        ' is kept.
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        ' Each rectangle is first defined centred at the origin and then moved into place. This
        ' left vertical strip spans x from -w/2-mu to -w/2 and y from -t/2 to t/2.
        areaPart.SetValue(-muDummy / 2.0, -tDummy / 2.0, muDummy / 2.0, tDummy / 2.0)
        areaPart.Move(-(w + muDummy) / 2.0, 0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-muDummy / 2.0, -tDummy / 2.0, muDummy / 2.0, tDummy / 2.0)
        areaPart.Move((w + muDummy) / 2.0, 0)

        ' Length of each outer piece of a horizontal strip, running from the outer face of a
        ' vertical strip to the figure's edge. With w=100, t=300 and mu=10 it gives (300-100)/2-10
        ' = 90.
        Dim flangeEdge As Double = (tDummy - w) / 2.0 - muDummy

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-flangeEdge / 2.0, -muDummy / 2.0, flangeEdge / 2.0, muDummy / 2.0)
        ' The centre x of -|t-flangeEdge|/2 puts the outer end at -t/2 and the inner end at
        ' -w/2-mu. With the example numbers, the piece spans -150 to -60 and butts against the
        ' left strip at -60. The y offset lifts the piece to span w/2 to w/2+mu, which is 50 to
        ' 60.
        areaPart.Move(-System.Math.Abs(tDummy - flangeEdge) / 2.0, (w + muDummy) / 2.0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        ' Middle piece of the upper strip, bridging the gap between the two vertical strips.
        areaPart.SetValue(-w / 2.0, -muDummy / 2.0, w / 2.0, muDummy / 2.0)
        areaPart.Move(0, (w + muDummy) / 2.0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-flangeEdge / 2.0, -muDummy / 2.0, flangeEdge / 2.0, muDummy / 2.0)
        areaPart.Move(System.Math.Abs(tDummy - flangeEdge) / 2.0, (w + muDummy) / 2.0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-flangeEdge / 2.0, -muDummy / 2.0, flangeEdge / 2.0, muDummy / 2.0)
        ' The lower horizontal strip mirrors the upper one in y, with the same three-piece split.
        areaPart.Move(-System.Math.Abs(tDummy - flangeEdge) / 2.0, -(w + muDummy) / 2.0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-w / 2.0, -muDummy / 2.0, w / 2.0, muDummy / 2.0)
        areaPart.Move(0, -(w + muDummy) / 2.0)

        areaPart = New vp_Rectangle()
        Me.Add(areaPart)
        If Not Object.ReferenceEquals(proxy, Nothing) Then
            areaPart.FillColor = proxy.SteelShearHeadColor
            Me.m_bindings.AddOneWay(Of Color)(Function() proxy.SteelShearHeadColor, Function() areaPart.FillColor, Nothing)
        End If
        areaPart.SetValue(-flangeEdge / 2.0, -muDummy / 2.0, flangeEdge / 2.0, muDummy / 2.0)
        areaPart.Move(System.Math.Abs(tDummy - flangeEdge) / 2.0, -(w + muDummy) / 2.0)
    End Sub


    ''' <summary>
    ''' Uses half the column height for this position. A positive value gives a circle whose centre
    ''' lies one radius below the column face, so the circle touches that face. Otherwise it returns
    ''' False and leaves r and p unchanged.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataBottom(position As Project.HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim y As Double = Me.getColumnHeight(position) / 2.0
        tryGetOpeningDataBottom = y > 0
        If tryGetOpeningDataBottom Then
            r = Me.m_openingRadius
            p = New vp_Point(0, -(y + r))
        End If
    End Function
    ''' <summary>
    ''' Same rule as the bottom case, but uses half the column width and places the circle to the
    ''' left of the column.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataLeft(position As Project.HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim x As Double = Me.getColumnWidth(position) / 2.0
        tryGetOpeningDataLeft = x > 0
        If tryGetOpeningDataLeft Then
            r = Me.m_openingRadius
            p = New vp_Point(-(x + r), 0)
        End If
    End Function
    ''' <summary>
    ''' Mirror of the left case: the circle's centre lies at x = half width + r.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataRight(position As Project.HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim x As Double = Me.getColumnWidth(position) / 2.0
        tryGetOpeningDataRight = x > 0
        If tryGetOpeningDataRight Then
            r = Me.m_openingRadius
            p = New vp_Point(x + r, 0)
        End If
    End Function
    ''' <summary>
    ''' Mirror of the bottom case: the circle's centre lies at y = half height + r.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataTop(position As Project.HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim y As Double = Me.getColumnHeight(position) / 2.0
        tryGetOpeningDataTop = y > 0
        If tryGetOpeningDataTop Then
            r = Me.m_openingRadius
            p = New vp_Point(0, y + r)
        End If
    End Function

#End Region

End Class
