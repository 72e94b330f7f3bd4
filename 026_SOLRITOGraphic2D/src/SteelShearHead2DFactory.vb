' Turns steel shear head calculation results into 2D plan and cut pictures. Each method reads the
' head's lengths in millimetres and wraps them in a SteelShearHeadProfile, or in an HSP or DURA
' subclass built straight from the results. It then looks up a section table keyed by the rounded
' height and picks the picture class by head type. Cuts of HSP-typed heads whose profile type is
' HEB use the HEB table defined here, and all other cuts and every plan use the U-profile table.
' Each public method returns Nothing when results, the head, the table row or the type is not
' matched, and the constructor's service container goes to every picture built.
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports HDRC = SOLRITO.Contracts
Imports HDRG = SOLRITO.Contracts.Calculation

Public Class SteelShearHead2DFactory
    Implements HDRC.ISteelShearHead2DFactory

    ''' <summary>
    ''' Passed unchanged to every plan and cut constructor.
    ''' </summary>
    Dim m_serviceContainer As HDRC.IApplicationService
    ''' <summary>
    ''' Only the cut constructors receive this flag; plans are built without it.
    ''' </summary>
    Dim m_withEventHandling As Boolean
    Public Sub New(ByVal serviceContainer As HDRC.IApplicationService, ByVal withEventHandling As Boolean)
        m_serviceContainer = serviceContainer
        m_withEventHandling = withEventHandling
    End Sub
    ''' <summary>
    ''' Interface entry point for cuts: it calls the two-argument overload, so no position is given,
    ''' and the cut comes back typed as vp_PartPicture, or as Nothing when no cut could be built.
    ''' </summary>
    Private Function createSteelShearHeadCutPicture(viewPort As vp_Viewport, results As HDRC.Calculation.ISteelShearHeadResults) As vp_PartPicture Implements HDRC.ISteelShearHead2DFactory.createSteelShearHeadCut
        Return Me.createSteelShearHeadCut(viewPort, results)
    End Function

    ''' <summary>
    ''' Interface entry point for plans: it always asks for dimension lines by calling the
    ''' three-argument overload with True.
    ''' </summary>
    Private Function createSteelShearHeadPlanPicture(viewPort As vp_Viewport, results As HDRC.Calculation.ISteelShearHeadResults) As vp_PartPicture Implements HDRC.ISteelShearHead2DFactory.createSteelShearHeadPlan
        Return Me.createSteelShearHeadPlan(viewPort, results, True)
    End Function
    ''' <summary>
    ''' Builds a plan without the dimension-line flag. Unlike the three-argument overload, the base
    ''' profile here carries the head's B and minCol values in its B and S slots. It returns Nothing
    ''' if results or its head is missing, if the height has no U-profile row, or if the type
    ''' matches none of the five cases.
    ''' </summary>
    Public Function createSteelShearHeadPlan(viewPort As vp_Viewport, results As HDRG.ISteelShearHeadResults) As ASteelShearHeadPlan
        Dim plan As ASteelShearHeadPlan = Nothing
        If results IsNot Nothing AndAlso results.SteelShearHead IsNot Nothing Then
            ' Lengths are read as raw millimetre Doubles because the profile constructor wraps
            ' each one back with Linear.mm; minCol fills the S parameter.
            Dim profile As New SteelShearHeadProfile(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm), results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), results.SteelShearHead.B.Value(Linear.mm), results.SteelShearHead.minCol.Value(Linear.mm))
            ' A new table instance is created on every call and is only read here.
            Dim profileUDictionary As New SteelShearHeadUProfileDictionary()
            ' The key is the height rounded by CInt, which rounds halves to even: 200.4 mm gives
            ' 200, 159.5 gives 160, and 160.5 also gives 160. A height with no row leaves plan as
            ' Nothing.
            If profileUDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then
                Dim UProfile As SteelShearHeadUProfile = profileUDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                ' hdbAN, hdbDN and hdbHN share the base profile built above; HSP and DURA ignore
                ' it and build their own profile from results, while all five take the same
                ' U-profile row.
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbAN
                        plan = New SteelShearHeadAN2DPlan(viewPort, m_serviceContainer, profile, UProfile)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbDN
                        plan = New SteelShearHeadDN2DPlan(viewPort, m_serviceContainer, profile, UProfile)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbHN
                        plan = New SteelShearHeadHN2DPlan(viewPort, m_serviceContainer, profile, UProfile)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        plan = New SteelShearHeadHSP2DPlan(viewPort, m_serviceContainer, HSPProfile, UProfile)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        ' Building the DURA profile casts the head to ISSHProperties_DURA, so this
                        ' branch relies on the head implementing that interface.
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        plan = New SteelShearHeadDURA2DPlan(viewPort, m_serviceContainer, DURAProfile, UProfile)
                End Select
            End If
        End If
        Return plan
    End Function

    ''' <summary>
    ''' Makes the same selection as the two-argument overload, but the base profile comes from the
    ''' seven-parameter constructor, so B and S are both zero, and only the hdbAN, hdbDN and hdbHN
    ''' plans are given showDimensionLines.
    ''' </summary>
    Public Function createSteelShearHeadPlan(viewPort As vp_Viewport, results As HDRG.ISteelShearHeadResults, ByVal showDimensionLines As Boolean) As ASteelShearHeadPlan
        Dim plan As ASteelShearHeadPlan = Nothing
        If results IsNot Nothing AndAlso results.SteelShearHead IsNot Nothing Then
            ' The trailing 0.0 is the S argument; the seven-parameter constructor supplies 0.0 for
            ' B itself.
            Dim profile As New SteelShearHeadProfile(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm), results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), 0.0)
            Dim profileUDictionary As New SteelShearHeadUProfileDictionary()
            If profileUDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then
                Dim UProfile As SteelShearHeadUProfile = profileUDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbAN
                        plan = New SteelShearHeadAN2DPlan(viewPort, m_serviceContainer, profile, UProfile, showDimensionLines)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbDN
                        plan = New SteelShearHeadDN2DPlan(viewPort, m_serviceContainer, profile, UProfile, showDimensionLines)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbHN
                        plan = New SteelShearHeadHN2DPlan(viewPort, m_serviceContainer, profile, UProfile, showDimensionLines)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        plan = New SteelShearHeadHSP2DPlan(viewPort, m_serviceContainer, HSPProfile, UProfile)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        plan = New SteelShearHeadDURA2DPlan(viewPort, m_serviceContainer, DURAProfile, UProfile)
                End Select
            End If
        End If
        Return plan
    End Function

    ''' <summary>
    ''' Builds a cross-section picture with no position. The HEB path is tried first, and the
    ''' U-profile path is used only when the head is not an HSP-typed HEB section.
    ''' </summary>
    Public Function createSteelShearHeadCut(viewPort As vp_Viewport, results As HDRG.ISteelShearHeadResults) As ASteelShearHeadCut
        Dim cut As ASteelShearHeadCut = Nothing
        If results IsNot Nothing AndAlso results.SteelShearHead IsNot Nothing Then
            Dim profile As New SteelShearHeadProfile(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm),
                                                     results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), 0.0)
            ' Only heads implementing ISSHProperties_HSP carry a profile type; for any other head
            ' this stays Nothing and the HEB branch is skipped.
            Dim sshProperty As HDRC.ISSHProperties_HSP = Nothing
            If results IsNot Nothing AndAlso TypeOf results.SteelShearHead Is HDRC.ISSHProperties_HSP Then sshProperty = CType(results.SteelShearHead, HDRC.ISSHProperties_HSP)
            ' An HEB profile type commits to the HEB table: the method returns from inside this
            ' block in every case, so the U-profile table is never consulted for such a head.
            If sshProperty IsNot Nothing AndAlso sshProperty.ProfilType = HDRC.EnumDictionary.ESteelShearHeadProfileType.HEB Then
                Dim hebDictionary As New SteelShearHeadHEBProfileDictionary()
                ' Keys run from 100 to 360 in steps of 20, from 400 to 700 in steps of 50, then
                ' 800, 900 and 1000, so a rounded height of 380 returns Nothing here.
                If Not hebDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then Return Nothing
                Dim hebProperty As SteelShearHeadHEBProfile = hebDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                ' Only HSP and DURA have HEB cuts; an HEB head of any other type leaves cut as
                ' Nothing, and that is what is returned.
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        cut = New SteelShearHeadHSP2DCut(viewPort, m_serviceContainer, HSPProfile, hebProperty, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        cut = New SteelShearHeadDURA2DCut(viewPort, m_serviceContainer, DURAProfile, hebProperty, m_withEventHandling)
                End Select
                Return cut
            End If

            ' Reached for heads that are not HSP-typed or whose profile type is not HEB. The
            ' selection mirrors the plan overloads, with the HSP and DURA cuts taking the
            ' U-profile row instead of an HEB row.
            Dim profileUDictionary As New SteelShearHeadUProfileDictionary()
            If profileUDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then
                Dim UProfile As SteelShearHeadUProfile = profileUDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbAN
                        cut = New SteelShearHeadAN2DCut(viewPort, m_serviceContainer, profile, UProfile, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbDN
                        cut = New SteelShearHeadDN2DCut(viewPort, m_serviceContainer, profile, UProfile, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbHN
                        cut = New SteelShearHeadHN2DCut(viewPort, m_serviceContainer, profile, UProfile, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        cut = New SteelShearHeadHSP2DCut(viewPort, m_serviceContainer, HSPProfile, UProfile, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        cut = New SteelShearHeadDURA2DCut(viewPort, m_serviceContainer, DURAProfile, UProfile, m_withEventHandling)
                End Select
            End If
        End If
        ' Nothing when results, the head, the U-profile row or the type match fails.
        Return cut
    End Function

    ''' <summary>
    ''' Same as the two-argument cut, with the HDBPosition forwarded to every cut constructor on
    ''' both the HEB and U-profile paths.
    ''' </summary>
    Public Function createSteelShearHeadCut(viewPort As vp_Viewport, results As HDRG.ISteelShearHeadResults, position As HDBPosition) As ASteelShearHeadCut
        Dim cut As ASteelShearHeadCut = Nothing
        If results IsNot Nothing AndAlso results.SteelShearHead IsNot Nothing Then
            Dim profile As New SteelShearHeadProfile(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm),
                                                     results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), 0.0)
            Dim sshProperty As HDRC.ISSHProperties_HSP = Nothing
            If results IsNot Nothing And TypeOf results.SteelShearHead Is HDRC.ISSHProperties_HSP Then sshProperty = CType(results.SteelShearHead, HDRC.ISSHProperties_HSP)
            If sshProperty IsNot Nothing AndAlso sshProperty.ProfilType = HDRC.EnumDictionary.ESteelShearHeadProfileType.HEB Then
                Dim hebDictionary As New SteelShearHeadHEBProfileDictionary()
                If Not hebDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then Return Nothing
                Dim hebProperty As SteelShearHeadHEBProfile = hebDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        cut = New SteelShearHeadHSP2DCut(viewPort, m_serviceContainer, HSPProfile, hebProperty, position, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        cut = New SteelShearHeadDURA2DCut(viewPort, m_serviceContainer, DURAProfile, hebProperty, position, m_withEventHandling)
                End Select
                Return cut
            End If

            Dim profileUDictionary As New SteelShearHeadUProfileDictionary()
            If profileUDictionary.ContainsKey(CInt(results.SteelShearHead.h.Value(Linear.mm))) Then
                Dim UProfile As SteelShearHeadUProfile = profileUDictionary.Item(CInt(results.SteelShearHead.h.Value(Linear.mm)))
                Select Case results.SteelShearHead.Type
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbAN
                        cut = New SteelShearHeadAN2DCut(viewPort, m_serviceContainer, profile, UProfile, position, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbDN
                        cut = New SteelShearHeadDN2DCut(viewPort, m_serviceContainer, profile, UProfile, position, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.hdbHN
                        cut = New SteelShearHeadHN2DCut(viewPort, m_serviceContainer, profile, UProfile, position, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.HSP
                        Dim HSPProfile As New SteelShearHeadProfile_HSP(results)
                        cut = New SteelShearHeadHSP2DCut(viewPort, m_serviceContainer, HSPProfile, UProfile, position, m_withEventHandling)
                    Case HDRC.EnumDictionary.ESteelShearHeadType.DURA
                        Dim DURAProfile As New SteelShearHeadProfile_DURA(results)
                        cut = New SteelShearHeadDURA2DCut(viewPort, m_serviceContainer, DURAProfile, UProfile, position, m_withEventHandling)
                End Select
            End If
        End If
        Return cut
    End Function

End Class
''' <summary>
''' Fixed HEB section table keyed by rounded head height in millimetres. Each row's first
''' constructor argument repeats the key, and the second equals the key up to 300 and stays at 300
''' from 320 upward. Rows are added in the constructor, so every new instance holds the same 24
''' entries, and a repeated key there would make Add throw.
''' </summary>
Public Class SteelShearHeadHEBProfileDictionary
    Inherits Dictionary(Of Integer, SteelShearHeadHEBProfile)
    Public Sub New()
        Me.Add(100, New SteelShearHeadHEBProfile(100, 100, 10, 6, 12))
        Me.Add(120, New SteelShearHeadHEBProfile(120, 120, 11, 6.5, 12))
        Me.Add(140, New SteelShearHeadHEBProfile(140, 140, 12, 7, 12))
        Me.Add(160, New SteelShearHeadHEBProfile(160, 160, 13, 8, 15))
        Me.Add(180, New SteelShearHeadHEBProfile(180, 180, 14, 8.5, 15))
        Me.Add(200, New SteelShearHeadHEBProfile(200, 200, 15, 9, 18))
        Me.Add(220, New SteelShearHeadHEBProfile(220, 220, 16, 9.5, 18))
        Me.Add(240, New SteelShearHeadHEBProfile(240, 240, 17, 10, 21))
        Me.Add(260, New SteelShearHeadHEBProfile(260, 260, 17.5, 10, 24))
        Me.Add(280, New SteelShearHeadHEBProfile(280, 280, 18, 10.5, 24))
        Me.Add(300, New SteelShearHeadHEBProfile(300, 300, 19, 11, 27))
        Me.Add(320, New SteelShearHeadHEBProfile(320, 300, 20.5, 11.5, 27))
        Me.Add(340, New SteelShearHeadHEBProfile(340, 300, 21.5, 12, 27))
        Me.Add(360, New SteelShearHeadHEBProfile(360, 300, 22.5, 12.5, 27))
        Me.Add(400, New SteelShearHeadHEBProfile(400, 300, 24, 13.5, 27))
        Me.Add(450, New SteelShearHeadHEBProfile(450, 300, 26, 14, 27))
        Me.Add(500, New SteelShearHeadHEBProfile(500, 300, 28, 14.5, 27))
        Me.Add(550, New SteelShearHeadHEBProfile(550, 300, 29, 15, 27))
        Me.Add(600, New SteelShearHeadHEBProfile(600, 300, 30, 15.5, 27))
        Me.Add(650, New SteelShearHeadHEBProfile(650, 300, 31, 16, 27))
        Me.Add(700, New SteelShearHeadHEBProfile(700, 300, 32, 17, 27))
        Me.Add(800, New SteelShearHeadHEBProfile(800, 300, 33, 17.5, 30))
        Me.Add(900, New SteelShearHeadHEBProfile(900, 300, 35, 18.5, 30))
        Me.Add(1000, New SteelShearHeadHEBProfile(1000, 300, 36, 19, 30))
    End Sub
End Class
''' <summary>
''' Holder of a shear head's name, type and lengths as Linear values, with numeric inputs taken as
''' millimetres. D1 and D2 are not constructor parameters and start at 5 cm and 2 cm.
''' </summary>
Public Class SteelShearHeadProfile
    Private m_name As String = String.Empty
    Private m_type As HDRC.EnumDictionary.ESteelShearHeadType
    Private m_a As Linear = Nothing
    Private m_e As Linear = Nothing
    Private m_h As Linear = Nothing
    Private m_x As Linear = Nothing
    Private m_b As Linear = Nothing
    Private m_s As Linear = Nothing
    Private m_d1 As Linear = Nothing
    Private m_d2 As Linear = Nothing
    ''' <summary>
    ''' Private so it runs only through the public constructors' Me.New() call, which sets the D1
    ''' and D2 defaults before the other values are assigned.
    ''' </summary>
    Private Sub New()
        D1 = Linear.Create(5, Linear.cm)
        D2 = Linear.Create(2, Linear.cm)
    End Sub
    ''' <summary>
    ''' Each Double is wrapped with Linear.mm, so callers must pass millimetre values; for example,
    ''' a = 250 becomes a 250 mm Linear, equal to 25 cm.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal type As HDRC.EnumDictionary.ESteelShearHeadType, ByVal a As Double, ByVal e As Double, ByVal h As Double, ByVal x As Double, ByVal b As Double, ByVal s As Double)
        Me.New()
        Me.Name = name
        Me.Type = type
        Me.A = Linear.Create(a, Linear.mm)
        Me.E = Linear.Create(e, Linear.mm)
        Me.H = Linear.Create(h, Linear.mm)
        Me.X = Linear.Create(x, Linear.mm)
        Me.B = Linear.Create(b, Linear.mm)
        Me.S = Linear.Create(s, Linear.mm)
    End Sub
    ''' <summary>
    ''' Shorthand for heads without a B value: it forwards 0.0 as b, so B becomes a 0 mm Linear
    ''' rather than Nothing.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal type As HDRC.EnumDictionary.ESteelShearHeadType, ByVal a As Double, ByVal e As Double, ByVal h As Double, ByVal x As Double, ByVal s As Double)
        Me.New(name, type, a, e, h, x, 0.0, s)
    End Sub
    ''' <summary>
    ''' Only the constructors can change the name; the other properties have public setters.
    ''' </summary>
    Public Property Name As String
        Get
            Return m_name
        End Get
        Private Set(value As String)
            m_name = value
        End Set
    End Property
    Public Property Type As HDRC.EnumDictionary.ESteelShearHeadType
        Get
            Return m_type
        End Get
        Set(value As HDRC.EnumDictionary.ESteelShearHeadType)
            m_type = value
        End Set
    End Property
    Public Property A As Linear
        Get
            Return m_a
        End Get
        Set(value As Linear)
            m_a = value
        End Set
    End Property
    Public Property E As Linear
        Get
            Return m_e
        End Get
        Set(value As Linear)
            m_e = value
        End Set
    End Property
    Public Property H As Linear
        Get
            Return m_h
        End Get
        Set(value As Linear)
            m_h = value
        End Set
    End Property
    Public Property X As Linear
        Get
            Return m_x
        End Get
        Set(value As Linear)
            m_x = value
        End Set
    End Property
    Public Property B As Linear
        Get
            Return m_b
        End Get
        Set(value As Linear)
            m_b = value
        End Set
    End Property
    Public Property S As Linear
        Get
            Return m_s
        End Get
        Set(value As Linear)
            m_s = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 5 cm from the private constructor; no constructor parameter sets it.
    ''' </summary>
    Public Property D1 As Linear
        Get
            Return m_d1
        End Get
        Set(value As Linear)
            m_d1 = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 2 cm, set the same way as D1.
    ''' </summary>
    Public Property D2 As Linear
        Get
            Return m_d2
        End Get
        Set(value As Linear)
            m_d2 = value
        End Set
    End Property

End Class
