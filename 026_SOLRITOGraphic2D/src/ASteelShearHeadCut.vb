' Draws a 2D cut through a steel shear head built from either U or HEB profile sections, as a
' picture part whose fill and line colours follow a colour provider. Each constructor can
' subscribe to the calculation service's Cleared event, then calls an init overload that clears
' the picture, resets the legend and picks a U or HEB builder from the type of the profile
' properties. A builder adds shapes, lets the subclass add its own graphic through setGraphic,
' computes bounds, and then derives the marking points and a height dimension line from those
' bounds. Overloads that take an HDBPosition place the cut relative to slab and column; the others
' centre it on the origin.
Imports SOLRITO.Contracts
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports SOLRITO.Project

''' <summary>
''' Subclasses supply only setGraphic; the base class builds, positions and dimensions the profile
''' sections and owns the marking and legend state that setLegend reads later.
''' </summary>
Public MustInherit Class ASteelShearHeadCut
    Inherits AbstractBindingPartPicture

    ''' <summary>
    ''' Every profile, slab and column length is read in centimetres through this unit, so all
    ''' drawing coordinates are in cm. SingleFoundationLX is the one value read in millimetres, and
    ''' the code divides it by 10 to match.
    ''' </summary>
    Protected ReadOnly m_measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    ''' <summary>
    ''' Set to 0 by the unpositioned builders and to (A - column a) / 2 by the positioned ones.
    ''' </summary>
    Private m_columnSupernatant As Double
    Protected m_dimLineHeight As vp_Dimensional_Line
    Private m_positionMarkingNumber As PositionMarking
    ''' <summary>
    ''' Read only by setLegend, so the marking appears or disappears only when the property is
    ''' assigned, not when the cut is rebuilt.
    ''' </summary>
    Private m_isMarkingVisibible As Boolean
    ''' <summary>
    ''' Number shown in the position marking, computed from the rail list by getPositionNumber in
    ''' the positioned builders. It stays 0 after an unpositioned build.
    ''' </summary>
    Protected m_positionNumber As Integer
    ''' <summary>
    ''' Only the positioned overloads set this. Bottom plates and single foundations set it to True.
    ''' </summary>
    Protected m_markingPlacedBottom As Boolean
    ''' <summary>
    ''' Written by every builder after SetBounds and read by setLegend, which builds no marking
    ''' while either point is Nothing.
    ''' </summary>
    Protected m_positionMarkingNumberInsertPoint As vp_Point
    Protected m_positionMarkingNumberReferencePoint As vp_Point
    Private m_name As String
    ''' <summary>
    ''' Receives one profile name for each cut drawn, and is replaced with a new empty list at each
    ''' init.
    ''' </summary>
    Private m_legend As List(Of String)
    Private m_calculationService As ICalculationService
    ''' <summary>
    ''' The same flag decides whether the constructor attaches the Cleared handler and whether
    ''' Dispose detaches it, so the two always pair up.
    ''' </summary>
    Private m_withEventHandling As Boolean

    ''' <summary>
    ''' Called once by each builder after its base shapes are added and before SetBounds, so
    ''' anything the subclass adds here is counted in the bounds that the marking points and
    ''' dimension line use.
    ''' </summary>
    Protected MustOverride Sub setGraphic(profile As SteelShearHeadProfile,
                                          profileProperties As ISteelShearHeadProfileProperties)

    ''' <summary>
    ''' Builds an unpositioned cut centred on the origin. When withEventHandling is True and the
    ''' service exists, Dispose must be called later so that the service's event no longer holds
    ''' this picture.
    ''' </summary>
    Public Sub New(viewPort As vp_Viewport,
                   serviceContainer As Contracts.IApplicationService,
                   profile As SteelShearHeadProfile,
                   uProfile As Contracts.ISteelShearHeadProfileProperties,
                   withEventHandling As Boolean)

        MyBase.New(viewPort, serviceContainer)

        m_withEventHandling = withEventHandling
        m_calculationService = serviceContainer.GetService(Of ICalculationService)
        ' Subscribing before init means a Cleared event raised at any time after this point
        ' empties the picture through cleared.
        If m_withEventHandling AndAlso m_calculationService IsNot Nothing Then AddHandler m_calculationService.Cleared, AddressOf cleared
        init(serviceContainer, profile, uProfile)
    End Sub

    ''' <summary>
    ''' Builds a cut placed against the slab and column described by position, including the
    ''' position number and the top or bottom placement of the marking.
    ''' </summary>
    Public Sub New(viewPort As vp_Viewport, serviceContainer As IApplicationService,
                   profile As SteelShearHeadProfile, uProfile As ISteelShearHeadProfileProperties, position As HDBPosition, withEventHandling As Boolean)
        MyBase.New(viewPort, serviceContainer)

        m_withEventHandling = withEventHandling
        m_calculationService = serviceContainer.GetService(Of ICalculationService)
        If m_withEventHandling AndAlso m_calculationService IsNot Nothing Then AddHandler m_calculationService.Cleared, AddressOf cleared
        init(serviceContainer, profile, uProfile, position)
    End Sub

    Public Sub Dispose()
        ' Detaches only under the same condition that attached the handler in the constructor, so
        ' calling it when nothing was attached does nothing.
        If m_withEventHandling AndAlso m_calculationService IsNot Nothing Then RemoveHandler m_calculationService.Cleared, AddressOf cleared
    End Sub

    Friend Property ColumnSupernatant As Double
        <DebuggerStepThrough> Get
            Return Me.m_columnSupernatant
        End Get
        Set(value As Double)
            Me.m_columnSupernatant = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the child graphic along with the field: the old line is removed from the
    ''' picture before the new one is added. Repeated builds therefore never leave a stale dimension
    ''' line, and assigning Nothing simply removes the current one.
    ''' </summary>
    Public Property DimensionLineHeight As vp_Dimensional_Line
        <DebuggerStepThrough> Get
            Return Me.m_dimLineHeight
        End Get
        Protected Set(ByVal value As vp_Dimensional_Line)
            If Not Me.DimensionLineHeight Is Nothing Then
                Me.Remove(Me.DimensionLineHeight)
            End If
            Me.m_dimLineHeight = value
            If Not Me.DimensionLineHeight Is Nothing Then
                Me.Add(Me.DimensionLineHeight)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works like DimensionLineHeight: replacing the marking removes the previous one from the
    ''' picture first, so at most one marking is drawn.
    ''' </summary>
    Protected Property PositionMarkingNumber As PositionMarking
        <DebuggerStepThrough> Get
            Return Me.m_positionMarkingNumber
        End Get
        Set(value As PositionMarking)
            If Not m_positionMarkingNumber Is Nothing Then
                Remove(PositionMarkingNumber)
            End If
            m_positionMarkingNumber = value
            If Not m_positionMarkingNumber Is Nothing Then
                Add(PositionMarkingNumber)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning this rebuilds or removes the position marking right away through setLegend, using
    ''' the marking points and number stored by the last build.
    ''' </summary>
    Public Property IsMarkingVisibible As Boolean
        <DebuggerStepThrough> Get
            Return m_isMarkingVisibible
        End Get
        Set(value As Boolean)
            m_isMarkingVisibible = value
            setLegend()
        End Set
    End Property

    Public Property Name As String
        <DebuggerStepThrough> Get
            Return m_name
        End Get
        <DebuggerStepThrough> Private Set(value As String)
            m_name = value
        End Set
    End Property

    Public Property Legend As List(Of String)
        <DebuggerStepThrough> Get
            Return m_legend
        End Get
        <DebuggerStepThrough> Protected Set(value As List(Of String))
            m_legend = value
        End Set
    End Property

#Region "Event Handling"

    ''' <summary>
    ''' Handler for the calculation service's Cleared event; it removes every graphic of this
    ''' picture but leaves Legend and the stored marking points as they were.
    ''' </summary>
    Private Sub cleared(sender As Object, e As EventArgs)
        Me.Clear()
    End Sub

#End Region

    ''' <summary>
    ''' Clear comes first so that a repeated init does not stack a second cut on the first. The two
    ''' type checks are independent, so properties that match both interfaces get both cuts, and
    ''' properties that match neither leave an empty picture with an empty legend.
    ''' </summary>
    Protected Overridable Sub init(serviceContainer As Contracts.IApplicationService,
                                   profile As SteelShearHeadProfile,
                                   profileProperties As Contracts.ISteelShearHeadProfileProperties)
        Clear()
        Legend = New List(Of String)
        Dim uProfile As SteelShearHeadUProfile = Nothing
        Dim hebProfile As SteelShearHeadHEBProfile = Nothing

        If TypeOf profileProperties Is ISteelShearHeadUProfileProperties Then
            uProfile = DirectCast(profileProperties, SteelShearHeadUProfile)
            CreateUProfileCut(profile, uProfile)
        End If

        If TypeOf profileProperties Is ISteelShearHeadHEBProfileProperties Then
            hebProfile = DirectCast(profileProperties, SteelShearHeadHEBProfile)
            CreateHEBProfileCut(profile, hebProfile)
        End If
    End Sub

    ''' <summary>
    ''' Unpositioned U cut: a filled rectangle of E by H is centred on the origin, and one U section
    ''' is set at each side. A null viewport, profile or properties exits before anything is added,
    ''' leaving the legend empty.
    ''' </summary>
    Private Sub CreateUProfileCut(profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
        If Viewport Is Nothing OrElse profile Is Nothing OrElse uProfile Is Nothing Then Exit Sub

        Dim colorProvider = m_serviceProvider.GetService(Of ColorProxyController)
        Dim uPolygon = New SteelShearHeadUPolygonCut(Viewport, uProfile)
        Add(uPolygon)
        If Not colorProvider Is Nothing Then
            uPolygon.FillColor = colorProvider.SteelShearHeadColor
            ' The colour is assigned once and then kept in step through a one-way binding, so
            ' later colour changes in the provider repaint the section without a rebuild. Every
            ' shape below follows the same pattern.
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() uPolygon.FillColor)
        End If
        Legend.Add(profile.Name)

        Dim width = profile.E.Value(m_measurementUnit)
        Dim height = profile.H.Value(m_measurementUnit)

        ColumnSupernatant = 0

        Dim rect As New vp_Rectangle
        Add(rect)
        ' With E = 40 and H = 20 the rectangle spans x from -20 to 20 and y from 10 to -10,
        ' centred on the origin.
        rect.SetValue(-width / 2, height / 2, width / 2, -height / 2)

        Dim barrierPolygon As New vp_Rectangle
        ' The barrier rectangle is drawn only for HSP profiles, with its width t_HT centred on x =
        ' 0 and its lower side on the bottom of the rectangle at -height / 2.
        If TypeOf profile Is SteelShearHeadProfile_HSP Then
            Dim profileHSP = DirectCast(profile, SteelShearHeadProfile_HSP)
            Dim barrierPolygonWidth = profileHSP.t_HT.Value(m_measurementUnit)

            Dim barrierPolygonHeight = profileHSP.h_HT.Value(m_measurementUnit)
            Add(barrierPolygon)

            If Not colorProvider Is Nothing Then
                barrierPolygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() barrierPolygon.FillColor)
            End If
            barrierPolygon.SetValueC(-barrierPolygonWidth / 2, -height / 2, barrierPolygonWidth, barrierPolygonHeight)
        End If

        If Not colorProvider Is Nothing Then
            rect.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() rect.FillColor)
        End If


        ' The first U section goes to the right edge at x = width / 2. The variable is then reused
        ' for a second section, so only the last one created is reachable afterwards.
        uPolygon.MoveTo(width / 2, 0)
        uPolygon = New SteelShearHeadUPolygonCut(Viewport, uProfile)
        Add(uPolygon)

        If Not colorProvider Is Nothing Then
            uPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() uPolygon.FillColor)
        End If

        ' The second section is moved to the left edge and then driven by 180 around a point on
        ' that edge, halfway up its own bounds, so that it faces the first one.
        uPolygon.MoveTo(-width / 2, height)
        uPolygon.Drive(New vp_Point(-width / 2, uPolygon.Bounds.Height / 2), 180)

        setGraphic(profile, uProfile)

        ' Bounds must be computed after setGraphic and before the marking points and dimension
        ' line below, because both are derived from them.
        SetBounds()

        ' The marking is inserted on the left edge, and its reference point is at the top centre
        ' of the bounds.
        m_positionMarkingNumberInsertPoint = New vp_Point(Bounds.Left, Bounds.Top + Bounds.Width / 2)
        m_positionMarkingNumberReferencePoint = New vp_Point(Bounds.Left + Bounds.Width / 2, Bounds.Top)

        DimensionLineHeight = New vp_Dimensional_Line(Viewport)
        If Not colorProvider Is Nothing Then
            DimensionLineHeight.LineColor = colorProvider.DimensionLineColor
            m_bindings.AddOneWay(Function() colorProvider.DimensionLineColor, Function() DimensionLineHeight.LineColor)
        End If
        ' The unpositioned height dimension runs down the right edge of the bounds, from top to
        ' bottom, labelled with the "h = " prefix.
        DimensionLineHeight.SetValue(Bounds.Right, Bounds.Top, Bounds.Right, Bounds.Bottom, "h = ")

    End Sub


    ''' <summary>
    ''' Unpositioned HEB cut: two HEB sections are joined by a filled outline polygon. It needs an
    ''' HSP profile, because the width A - 2 · b_UNP and the barrier come from HSP members; any
    ''' other profile type exits without drawing.
    ''' </summary>
    Private Sub CreateHEBProfileCut(profile As SteelShearHeadProfile, hebProfile As SteelShearHeadHEBProfile)

        Dim profileHSP = TryCast(profile, SteelShearHeadProfile_HSP)

        If Viewport Is Nothing OrElse profileHSP Is Nothing OrElse hebProfile Is Nothing Then Exit Sub

        Dim colorProvider = m_serviceProvider.GetService(Of ColorProxyController)
        Dim hebPolygon = New SteelShearHeadHEBPolygonCut(Viewport, hebProfile)
        Add(hebPolygon)

        If Not colorProvider Is Nothing Then
            hebPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() hebPolygon.FillColor)
        End If
        Legend.Add(profile.Name)

        ' For example, A = 60 and b_UNP = 8 give an inner width of 60 - 16 = 44 between the two
        ' HEB sections.
        Dim width = profileHSP.A.Value(m_measurementUnit) - 2 * profileHSP.b_UNP.Value(m_measurementUnit)
        Dim height = profileHSP.H.Value(m_measurementUnit)

        ColumnSupernatant = 0

        Dim TG = hebProfile.TG.Value(m_measurementUnit)
        Dim TS = hebProfile.TS.Value(m_measurementUnit)
        Dim B = hebProfile.B.Value(m_measurementUnit)
        Dim H = hebProfile.H.Value(m_measurementUnit)
        Dim R = hebProfile.R.Value(m_measurementUnit)


        'Neuen Path hinzufügen
        Dim polygon = New vp_Polygon(Viewport)
        Add(polygon)
        'Punkt positionieren
        polygon.NewPoint(-width / 2, -height / 2)
        polygon.NewPointDelta(width, 0)
        'Aktuellen Punkt in delta Angabe um Dicke verschieben
        polygon.NewPointDelta(0, TG)
        polygon.NewPointDelta((B / 2) - (TS / 2) - R, 0)
        'Neuen Punkt als Kurve schalten und berechnen
        polygon.CreateCurve(0, R, 90, 8)
        'Innen senkrecht runter fahren 

        polygon.NewPointDelta(0, height - (2 * TG) - (2 * R))
        polygon.CreateCurve(-R, 0, 90, 8)

        polygon.NewPointDelta(-(B / 2) + R + (TS / 2), 0)
        polygon.NewPointDelta(0, TG)
        'mitte zu Flansch Oberkante
        polygon.NewPointDelta(-width, 0)
        'Rechts
        polygon.NewPointDelta(0, -TG)
        polygon.NewPointDelta(-(B / 2) + (TS / 2) + R, 0)
        polygon.CreateCurve(0, -R, 90, 8)
        polygon.NewPointDelta(0, -H + (2 * TG) + (2 * R))
        polygon.CreateCurve(R, 0, 90, 8)
        polygon.NewPointDelta((B / 2) - R - (TS / 2), 0)

        If Not colorProvider Is Nothing Then
            polygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() polygon.FillColor)
        End If


        'Barrierepolygon
        Dim barrierPolygon As New vp_Rectangle
        Dim barrierPolygonWidth = profileHSP.t_HT.Value(m_measurementUnit)
        Dim barrierPolygonHeight = profileHSP.h_HT.Value(m_measurementUnit)
        Add(barrierPolygon)
        If Not colorProvider Is Nothing Then
            barrierPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() barrierPolygon.FillColor)
        End If
        barrierPolygon.SetValueC(-barrierPolygonWidth / 2, -height / 2, barrierPolygonWidth, barrierPolygonHeight)

        ' The HEB sections sit just outside the inner width, with their centres B / 2 beyond each
        ' edge. With width 44 and B = 20 that gives x = 32 on the right and x = -32 on the left,
        ' both at height H / 2.
        hebPolygon.MoveTo(width / 2 + hebProfile.B.Value(m_measurementUnit) / 2, hebProfile.H.Value(m_measurementUnit) / 2)

        hebPolygon = New SteelShearHeadHEBPolygonCut(Viewport, hebProfile)
        Add(hebPolygon)
        If Not colorProvider Is Nothing Then
            hebPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() hebPolygon.FillColor)
        End If
        hebPolygon.MoveTo(-width / 2 - hebProfile.B.Value(m_measurementUnit) / 2, hebProfile.H.Value(m_measurementUnit) / 2)
        setGraphic(profile, hebProfile)

        SetBounds()

        ' These use the same marking points and right-edge dimension line as the unpositioned U
        ' cut, so both unpositioned cuts are marked alike.
        m_positionMarkingNumberInsertPoint = New vp_Point(Bounds.Left, Bounds.Top + Bounds.Width / 2)
        m_positionMarkingNumberReferencePoint = New vp_Point(Bounds.Left + Bounds.Width / 2, Bounds.Top)

        DimensionLineHeight = New vp_Dimensional_Line(Viewport)
        If Not colorProvider Is Nothing Then
            DimensionLineHeight.LineColor = colorProvider.DimensionLineColor
            m_bindings.AddOneWay(Function() colorProvider.DimensionLineColor, Function() DimensionLineHeight.LineColor)
        End If
        DimensionLineHeight.SetValue(Bounds.Right, Bounds.Top, Bounds.Right, Bounds.Bottom, "h = ")
    End Sub

    ''' <summary>
    ''' Positioned counterpart of init: it follows the same clear, legend reset and independent type
    ''' dispatch, but passes position on so the builders can place the cut against slab and column.
    ''' </summary>
    Protected Overridable Sub init(serviceContainer As Contracts.IApplicationService,
                                   profile As SteelShearHeadProfile,
                                   profileProperties As Contracts.ISteelShearHeadProfileProperties,
                                   position As HDBPosition)
        Clear()
        Legend = New List(Of String)
        Dim uProfile As SteelShearHeadUProfile = Nothing
        Dim hebProfile As SteelShearHeadHEBProfile = Nothing

        If TypeOf profileProperties Is ISteelShearHeadUProfileProperties Then
            uProfile = DirectCast(profileProperties, SteelShearHeadUProfile)
            CreateUProfileCut(profile, position, uProfile)
        End If

        If TypeOf profileProperties Is ISteelShearHeadHEBProfileProperties Then
            hebProfile = DirectCast(profileProperties, SteelShearHeadHEBProfile)
            CreateHEBProfileCut(profile, position, hebProfile)
        End If
    End Sub

    ''' <summary>
    ''' Positioned U cut. The rectangle and barrier are first built at the origin and then moved
    ''' into place by offsetY, which puts the section c away from the bottom or top face of the
    ''' slab.
    ''' </summary>
    Private Sub CreateUProfileCut(profile As SteelShearHeadProfile, position As HDBPosition, uProfile As SteelShearHeadUProfile)
        If Viewport Is Nothing OrElse profile Is Nothing OrElse uProfile Is Nothing Then Exit Sub

        Dim uPolygon = New SteelShearHeadUPolygonCut(Viewport, uProfile)
        Dim colorProvider = m_serviceProvider.GetService(Of ColorProxyController)
        Add(uPolygon)
        If Not colorProvider Is Nothing Then
            uPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() uPolygon.FillColor)
        End If
        Legend.Add(profile.Name)

        ' Worked example: E = 60 and column a = 30 give width (60 + 30) / 2 = 45. The single foundation
        ' branch replaces this with E.
        Dim width = (profile.E.Value(m_measurementUnit) + position.Geometry.Column.a(m_measurementUnit)) / 2
        Dim height = profile.H.Value(m_measurementUnit)

        'ColumnSupernatant: Strecke von Unterkante Strecklage bis Unterkante Profil/ kein Holz zwischen Profil und Wand/Stütze
        ColumnSupernatant = (profile.A.Value(m_measurementUnit) - position.Geometry.Column.a(m_measurementUnit)) / 2

        Dim rect As New vp_Rectangle
        Add(rect)
        Dim barrierPolygon As New vp_Rectangle
        Dim offsetY As Double
        If TypeOf profile Is SteelShearHeadProfile_HSP Then
            Dim profileHSP = DirectCast(profile, SteelShearHeadProfile_HSP)
            Dim barrierPolygonWidth = profileHSP.t_HT.Value(m_measurementUnit)
            Dim barrierPolygonHeight = profileHSP.h_HT.Value(m_measurementUnit)
            Add(barrierPolygon)
            If Not colorProvider Is Nothing Then
                barrierPolygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() barrierPolygon.FillColor)
            End If
            ' The barrier is created at the origin here and is moved into place only after the
            ' slab type is known, in whichever branch applies.
            barrierPolygon.SetValueC(0, 0, barrierPolygonWidth, barrierPolygonHeight)
        End If

        ' Single foundations draw the full symmetric section around half the single foundation
        ' length instead of one side from x = 0.
        If position.Geometry.Slab.SlabType.Equals(Contracts.EnumDictionary.SlabTyp.SingleFoundation) Then
            width = profile.E.Value(m_measurementUnit)

            rect.SetValueC(0, 0, width, height) 'InsertPoint in Centre
            If Not colorProvider Is Nothing Then
                rect.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() rect.FillColor)
            End If

            ' For a bottom placement, offsetY = h / 2 - height - c; otherwise it is -h / 2 + c.
            ' With slab h = 30, height = 10 and c = 3 these give 2 and -12.
            m_markingPlacedBottom = SlabIsBottom(position.Geometry.Slab.SlabType)

            If m_markingPlacedBottom Then
                offsetY = position.Geometry.Slab.h.Value(m_measurementUnit) / 2 - height - position.StealShearHead.c(m_measurementUnit)
            Else
                offsetY = -position.Geometry.Slab.h.Value(m_measurementUnit) / 2 + position.StealShearHead.c(m_measurementUnit)
            End If

            ' Half the single foundation length, converted from mm to cm, is the centre line of
            ' the drawing. LX = 2000 mm gives a centre at 100 cm, so with width = 40 the rectangle
            ' is moved by 80.
            rect.Move(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - width / 2, offsetY)
            barrierPolygon.Move(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - barrierPolygon.Bounds.Width / 2, offsetY)

            ' One U section goes to the right end of the rectangle at mid height. A second one is
            ' created for the left end and driven by 180 about its insertion point.
            uPolygon.MoveTo(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 + width / 2, offsetY + height / 2)

            uPolygon = New SteelShearHeadUPolygonCut(Viewport, uProfile)
            Add(uPolygon)
            If Not colorProvider Is Nothing Then
                uPolygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() uPolygon.FillColor)
            End If
            uPolygon.MoveTo(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - width / 2, offsetY + height / 2)
            uPolygon.Drive(New vp_Point(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - width / 2, offsetY + height / 2), 180)

        Else
            ' Outside single foundations only one side is drawn: the rectangle starts at x = 0, and
            ' a single U profile is placed at its far end with no mirrored copy.
            rect.SetValueC(0, 0, width, height)
            If Not colorProvider Is Nothing Then
                rect.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() rect.FillColor)
            End If

            m_markingPlacedBottom = SlabIsBottom(position.Geometry.Slab.SlabType)

            If m_markingPlacedBottom Then
                offsetY = position.Geometry.Slab.h.Value(m_measurementUnit) / 2 - height - position.StealShearHead.c(m_measurementUnit)
            Else
                offsetY = -position.Geometry.Slab.h.Value(m_measurementUnit) / 2 + position.StealShearHead.c(m_measurementUnit)
            End If

            rect.Move(0, offsetY)
            ' Outside single foundations the barrier is centred on the column's half width a / 2
            ' instead of on the rectangle.
            barrierPolygon.Move(position.Geometry.Column.a(m_measurementUnit) / 2 - barrierPolygon.Bounds.Width / 2, offsetY)

            uPolygon.MoveTo(width, offsetY + height / 2)

        End If

        setGraphic(profile, uProfile)

        SetBounds()
        ' The marking points depend on both the bounds and offsetY, so this call has to follow
        ' SetBounds.
        setPositionMarkingNumberPoints(offsetY)
        ' The number is stored here, but it becomes visible only the next time IsMarkingVisibible
        ' is assigned.
        m_positionNumber = getPositionNumber(position.RailList)

        DimensionLineHeight = New vp_Dimensional_Line(Viewport)
        If Not colorProvider Is Nothing Then
            DimensionLineHeight.LineColor = colorProvider.DimensionLineColor
            m_bindings.AddOneWay(Function() colorProvider.DimensionLineColor, Function() DimensionLineHeight.LineColor)
        End If
        ' The positioned height dimension runs up the left edge, from bottom to top, with an empty
        ' text instead of the "h = " prefix.
        DimensionLineHeight.SetValue(Bounds.Left, Bounds.Bottom, Bounds.Left, Bounds.Top, String.Empty)
    End Sub

    ''' <summary>
    ''' Positioned HEB cut. Unlike the unpositioned builder it accepts any profile type and draws
    ''' the barrier only for HSP profiles. The outline starts on the line y = 0 and is then moved by
    ''' offsetY.
    ''' </summary>
    Private Sub CreateHEBProfileCut(profile As SteelShearHeadProfile, position As HDBPosition, hebProfile As SteelShearHeadHEBProfile)
        If Viewport Is Nothing OrElse profile Is Nothing OrElse hebProfile Is Nothing Then Exit Sub
        Dim hebPolygon = New SteelShearHeadHEBPolygonCut(Viewport, hebProfile)
        Dim colorProvider = m_serviceProvider.GetService(Of ColorProxyController)
        Add(hebPolygon)

        If Not colorProvider Is Nothing Then
            hebPolygon.FillColor = colorProvider.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() hebPolygon.FillColor)
        End If
        Legend.Add(profile.Name)

        ' Width and ColumnSupernatant are computed exactly as in the positioned U builder. In
        ' single foundations the width is then replaced by E.
        Dim width = (profile.E.Value(m_measurementUnit) + position.Geometry.Column.a(m_measurementUnit)) / 2
        Dim height = profile.H.Value(m_measurementUnit)

        'ColumnSupernatant: Strecke von Unterkante Strecklage bis Unterkante Profil/ kein Holz zwischen Profil und Wand/Stütze
        ColumnSupernatant = (profile.A.Value(m_measurementUnit) - position.Geometry.Column.a(m_measurementUnit)) / 2

        Dim TG = hebProfile.TG.Value(m_measurementUnit)
        Dim TS = hebProfile.TS.Value(m_measurementUnit)
        Dim B = hebProfile.B.Value(m_measurementUnit)
        Dim H = hebProfile.H.Value(m_measurementUnit)
        Dim R = hebProfile.R.Value(m_measurementUnit)

        Dim offsetY As Double

        'Neuen Path hinzufügen
        Dim polygon = New vp_Polygon(Viewport)
        Add(polygon)


        Dim barrierPolygon As New vp_Rectangle
        If TypeOf profile Is SteelShearHeadProfile_HSP Then
            Dim profileHSP = DirectCast(profile, SteelShearHeadProfile_HSP)
            Dim barrierPolygonWidth = profileHSP.t_HT.Value(m_measurementUnit)
            Dim barrierPolygonHeight = profileHSP.h_HT.Value(m_measurementUnit)
            Add(barrierPolygon)
            If Not colorProvider Is Nothing Then
                barrierPolygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() barrierPolygon.FillColor)
            End If
            barrierPolygon.SetValueC(0, 0, barrierPolygonWidth, barrierPolygonHeight)
        End If

        ' Single foundations get the full mirrored outline centred on x = 0, as in the
        ' unpositioned builder, and it is then moved to half the foundation length.
        If position.Geometry.Slab.SlabType.Equals(Contracts.EnumDictionary.SlabTyp.SingleFoundation) Then
            width = profile.E.Value(m_measurementUnit)
            'Punkt positionieren
            polygon.NewPoint(-width / 2, 0)
            'Aktuellen Punkt in delta Angabe um Dicke verschieben
            polygon.NewPointDelta(width, 0)
            polygon.NewPointDelta(0, TG)
            polygon.NewPointDelta((B / 2) - (TS / 2) - R, 0)
            'Neuen Punkt als Kurve schalten und berechnen
            polygon.CreateCurve(0, R, 90, 8)
            'Innen senkrecht runter fahren 

            polygon.NewPointDelta(0, height - (2 * TG) - (2 * R))
            polygon.CreateCurve(-R, 0, 90, 8)

            polygon.NewPointDelta(-(B / 2) + R + (TS / 2), 0)
            polygon.NewPointDelta(0, TG)
            'mitte zu Flansch Oberkante
            polygon.NewPointDelta(-width, 0)
            'Rechts
            polygon.NewPointDelta(0, -TG)
            polygon.NewPointDelta(-(B / 2) + (TS / 2) + R, 0)
            polygon.CreateCurve(0, -R, 90, 8)
            ' This vertical step uses the HEB section's own H, while the matching step on the
            ' right side uses the profile height.
            polygon.NewPointDelta(0, -H + (2 * TG) + (2 * R))
            polygon.CreateCurve(R, 0, 90, 8)
            polygon.NewPointDelta((B / 2) - R - (TS / 2), 0)

            If Not colorProvider Is Nothing Then
                polygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() polygon.FillColor)
            End If


            m_markingPlacedBottom = SlabIsBottom(position.Geometry.Slab.SlabType)

            If m_markingPlacedBottom Then
                offsetY = position.Geometry.Slab.h.Value(m_measurementUnit) / 2 - height - position.StealShearHead.c(m_measurementUnit)
            Else
                offsetY = -position.Geometry.Slab.h.Value(m_measurementUnit) / 2 + position.StealShearHead.c(m_measurementUnit)
            End If

            polygon.Move(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10, offsetY)
            barrierPolygon.Move(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - barrierPolygon.Bounds.Width / 2, offsetY)

            ' Each HEB section sits B / 2 beyond its end of the outline, with y at offsetY + H,
            ' not at the mid height used in the unpositioned builder.
            hebPolygon.MoveTo(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 + width / 2 + hebProfile.B.Value(m_measurementUnit) / 2, offsetY + hebProfile.H.Value(m_measurementUnit))

            hebPolygon = New SteelShearHeadHEBPolygonCut(Viewport, hebProfile)
            Add(hebPolygon)
            If Not colorProvider Is Nothing Then
                hebPolygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() hebPolygon.FillColor)
            End If

            hebPolygon.MoveTo(position.Geometry.Slab.SingleFoundationLX(Linear.mm) / 2 / 10 - width / 2 - hebProfile.B.Value(m_measurementUnit) / 2, offsetY + hebProfile.H.Value(m_measurementUnit))

        Else
            'Punkt positionieren
            polygon.NewPoint(0, 0)
            'Aktuellen Punkt in delta Angabe um Dicke verschieben
            polygon.NewPointDelta(width, 0)
            polygon.NewPointDelta(0, TG)
            polygon.NewPointDelta((B / 2) - (TS / 2) - R, 0)
            'Neuen Punkt als Kurve schalten und berechnen
            polygon.CreateCurve(0, R, 90, 8)
            'Innen senkrecht runter fahren 

            polygon.NewPointDelta(0, height - (2 * TG) - (2 * R))
            polygon.CreateCurve(-R, 0, 90, 8)

            polygon.NewPointDelta(-(B / 2) + R + (TS / 2), 0)
            polygon.NewPointDelta(0, TG)
            'mitte zu Flansch Oberkante
            polygon.NewPointDelta(-width, 0)


            If Not colorProvider Is Nothing Then
                polygon.FillColor = colorProvider.SteelShearHeadColor
                m_bindings.AddOneWay(Function() colorProvider.SteelShearHeadColor, Function() polygon.FillColor)
            End If

            m_markingPlacedBottom = SlabIsBottom(position.Geometry.Slab.SlabType)

            If m_markingPlacedBottom Then
                offsetY = position.Geometry.Slab.h.Value(m_measurementUnit) / 2 - height - position.StealShearHead.c(m_measurementUnit)
            Else
                offsetY = -position.Geometry.Slab.h.Value(m_measurementUnit) / 2 + position.StealShearHead.c(m_measurementUnit)
            End If

            polygon.Move(0, offsetY)
            barrierPolygon.Move(position.Geometry.Column.a(m_measurementUnit) / 2 - barrierPolygon.Bounds.Width / 2, offsetY)

            ' The single HEB section goes at the far end, x = width + B / 2. With width 45 and B =
            ' 20 that is 55.
            hebPolygon.MoveTo(width + (B / 2), offsetY + hebProfile.H.Value(m_measurementUnit))

        End If
        setGraphic(profile, hebProfile)

        SetBounds()
        setPositionMarkingNumberPoints(offsetY)
        m_positionNumber = getPositionNumber(position.RailList)

        DimensionLineHeight = New vp_Dimensional_Line(Viewport)
        If Not colorProvider Is Nothing Then
            DimensionLineHeight.LineColor = colorProvider.DimensionLineColor
            m_bindings.AddOneWay(Function() colorProvider.DimensionLineColor, Function() DimensionLineHeight.LineColor)
        End If
        DimensionLineHeight.SetValue(Bounds.Left, Bounds.Bottom, Bounds.Left, Bounds.Top, String.Empty)
    End Sub

    ''' <summary>
    ''' Reads the visibility flag, the stored points and the position number. A visible marking is
    ''' replaced by a new one on each call, and nothing is drawn while the points are still Nothing,
    ''' for example when the build exited early.
    ''' </summary>
    Private Sub setLegend()

        If IsMarkingVisibible Then
            If Not m_positionMarkingNumberInsertPoint Is Nothing AndAlso Not m_positionMarkingNumberReferencePoint Is Nothing Then
                PositionMarkingNumber = New PositionMarking
                PositionMarkingNumber.SetValues(m_positionMarkingNumberInsertPoint, m_positionMarkingNumberReferencePoint, m_positionNumber)
            End If
        Else
            PositionMarkingNumber = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The insert point is always at the horizontal centre of the bounds and the reference point at
    ''' three quarters of the width. Bounds with Left = 0 and Width = 40 give x = 20 and x = 30. For
    ''' a bottom placement the reference point lies on Top and the insert y is shifted by the full
    ''' offsetY; otherwise it lies on Bottom and the shift is offsetY / 2.
    ''' </summary>
    Protected Sub setPositionMarkingNumberPoints(offsetY As Double)
        If m_markingPlacedBottom Then
            m_positionMarkingNumberInsertPoint = New vp_Point(Bounds.Left + Bounds.Width / 2, Bounds.Top - offsetY - Bounds.Height / 2)
            m_positionMarkingNumberReferencePoint = New vp_Point(Bounds.Left + Bounds.Width * 3 / 4, Bounds.Top)
        Else
            m_positionMarkingNumberInsertPoint = New vp_Point(Bounds.Left + Bounds.Width / 2, Bounds.Bottom - offsetY / 2)
            m_positionMarkingNumberReferencePoint = New vp_Point(Bounds.Left + Bounds.Width * 3 / 4, Bounds.Bottom)
        End If
    End Sub

    ''' <summary>
    ''' Counts the distinct markings on the first rail only and adds 1. Markings A, B, A give 3. A
    ''' null or empty rail list, or a first rail with no elements, gives 1.
    ''' </summary>
    Protected Function getPositionNumber(railList As Contracts.IRailList) As Integer
        Dim positionNumber = 1

        Dim markingList = New List(Of String)

        If Not railList Is Nothing AndAlso railList.Count > 0 Then
            For Each element In railList(0).Elements
                ' Repeated markings are skipped, so each marking raises the number only once,
                ' however often it occurs.
                If Not markingList.Contains(element.Marking) Then
                    markingList.Add(element.Marking)
                    positionNumber += 1
                End If
            Next
        End If

        Return positionNumber
    End Function

    ''' <summary>
    ''' Only bottom plates and single foundations return True.
    ''' </summary>
    Protected Function SlabIsBottom(slabType As Contracts.EnumDictionary.SlabTyp) As Boolean
        Return slabType = Contracts.EnumDictionary.SlabTyp.BottomPlate OrElse slabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation
    End Function
End Class
