' Builds the perimeter geometry that the calculation measures, in three variants, and sets the
' starting values for the class's many Protected settings. CreateGeometryModel,
' CreateGeometryModel_u0 and CreateGeometryModel_u0_VRd_max each branch on m_Fall, write a new
' model into the shared m_PerimeterModel field, set its effective depth dm and append one
' OpeningModel per entry in Öffnungen. Each call replaces the model left by the previous one, so
' later reads of m_PerimeterModel see whichever variant ran last. The full variant carries real
' edge distances and angles, the blade-column flags and the steel shear head reduction. The u0
' variants drop the edges or set them to zero. The constructor points CreateGeometryModelAction at
' the full variant and fills in the defaults.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Math
Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis), IInnerPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IAnchorDistanceZoneC

#Region "Fields"
    ''' <summary>
    ''' Builds the perimeter model for the current case; the u0 steps swap it for a while.
    ''' </summary>
    Protected CreateGeometryModelAction As Action
    ''' <summary>
    ''' The constructor sets this to 1.1.
    ''' </summary>
    Protected min_BETA_red As Double

    ''' <summary>
    ''' The constructor gives these flags and factors their starting values, for example "ETAD" for
    ''' m_DesignCode, 1.5 for m_DistanceFactor_ua and "ucrit" for m_PerimeterID. Because they are
    ''' Protected, other parts of this partial class or derived classes can change them before the
    ''' geometry is built.
    ''' </summary>
    Protected m_DesignCode As String = String.Empty
    Protected m_VEdInput As Double
    Protected m_IsSigma0Auto As Boolean
    Protected m_IsSoilPressureIterative As Boolean
    Protected m_DistanceFactor_ua As Double
    Protected m_DIN4149 As Boolean
    Protected m_PerimeterID As String
    Protected m_LimitZoneC1_0d As Boolean
    Protected m_UseBottomPlateWithBETA_red As Boolean
    Protected m_allowRefreshPerimeterUa As Boolean
    ''' <summary>
    ''' When m_WithSteelShearHead is True, CreateGeometryModel subtracts m_cSSH from the model's dm.
    ''' Both u0 variants ignore these fields and always use the full m_d.
    ''' </summary>
    Protected m_WithSteelShearHead As Boolean
    Protected m_SteelShearHead As SOLRITO.Contracts.ISSHProperties_DURA
    Protected m_cSSH As Double
    Protected m_IsSharedCriticalSectionAllowed As Boolean
    Protected m_IsFirstCalculationVariant As Boolean
    Protected m_ConsiderCollapseReinforcementForVRds As Boolean
    Protected m_SwitchingToHDBZ As Boolean
    Protected m_Cost As Double
    Protected m_DecisiveReinforcement As SOLRITO.Contracts.EDecisiveCalculation
    Protected m_DetailingProposalForInclindedBars As ETADetailingProposalForInclindedBars()

    Protected m_zcf As Double
    Protected m_zdf As Double
    Protected m_ax As Double
    Protected m_maxls As Double
    Protected m_u35h As Double
    Protected m_IsUaRequired As Boolean
    Protected m_SIGMA_0_RedFactor As Double
    Protected m_Acrit_lsw As Double
    Protected m_InnerPerimeterType_Acrit As SOLRITO.Contracts.EnumDictionary.PerimeterType
    Protected m_OuterPerimeterType_Acrit As SOLRITO.Contracts.EnumDictionary.PerimeterType

    Protected m_CRdc_ucrit As Double
    Protected m_CRdc_VRdMax As Double
    Protected m_CRdc_a As Double
    Protected m_kappa_a As Double
    Protected m_min_vRd_ct_Factor As Double
    Protected m_min_vRd_ct_m_crit As Double
    Protected m_min_vRd_ct_m_a As Double
    Protected m_VRdc_VRdMax_m As Double
    Protected m_VRd_max_u0 As Double
    Protected m_u0_VRd_max As Double
    Protected m_ASt_u0 As Double
    Protected m_VRdc_a_req As Double
    Protected m_VEd_AA As Double
    Protected m_VRdc_AA As Double
    Protected m_VEd_AA_DIV_VRdc_AA As Double
    Protected m_r_out_req As Double
    Protected m_r_out_prov As Double
    Protected m_Asw_bu_bars_req As Double
    Protected m_VRds_bu_bars_req As Double
    Protected m_Alpha_BentUpBars As Double

    Protected m_l_bar_x As Double
    Protected m_l_bar_y As Double
    Protected m_l_bar_x_Slablength As Double
    Protected m_l_bar_y_Slablength As Double
    ''' <summary>
    ''' The four formula strings start as String.Empty, so reading them before they are assigned
    ''' gives an empty string rather than Nothing.
    ''' </summary>
    Protected m_l_bar_x_Formula As String = String.Empty
    Protected m_l_bar_y_Formula As String = String.Empty
    Protected m_l_bar_x_Slablength_Formula As String = String.Empty
    Protected m_l_bar_y_Slablength_Formula As String = String.Empty

    Protected m_Beta_dyn As Double
    Protected m_Beta_dynFak As Double
    Protected m_Beta_dynRed As Double
    Protected m_Basis_dyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
    Protected m_VRd_ct_a_Dyn As Double

    Protected m_minRohDIN4149 As Double
    Protected m_As2DIN4149 As Double
    Protected m_As3DIN4149 As Double
#End Region


    ''' <summary>
    ''' Builds the full model, which is the target of CreateGeometryModelAction after construction.
    ''' Edge cases get EdgeModel objects carrying the real distance and angle, whose side is picked
    ''' from PL. The depth is reduced when a steel shear head is present, and the blade-column flags
    ''' are copied onto the model.
    ''' </summary>
    Protected Sub CreateGeometryModel()

        ' Cases 1 to 10 each create a new model. If m_Fall is outside that range, no case matches,
        ' and the lines after the Select act on whatever model the field already holds.
        Select Case m_Fall
            Case 1 'Rechteck mitte
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 2 'Rechteck Rand senkrecht zur x-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = Me.m_a1, .y1 = Me.m_b1}
                ' An edge perpendicular to x uses distance m_E and angle m_E_AngleDEG. When
                ' PL.Rand_Oben is True the direction is Positive, otherwise Negative, so the edge
                ' is always placed on one side or the other.
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = m_E, .Angle = m_E_AngleDEG}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 3 'Rechteck Rand senkrecht zur y-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = Me.m_a1, .y1 = Me.m_b1}
                ' An edge perpendicular to y uses m_c and m_c_AngleDEG, and PL.Rand_Rechts chooses
                ' Positive or Negative in the same way.
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = m_c, .Angle = m_c_AngleDEG}
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 4 'Rechteck Innenecke
                ' A corner combines both edges, so it needs m_E, m_c and both PL flags.
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner, .x1 = Me.m_a1, .y1 = Me.m_b1}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = m_E, .Angle = m_E_AngleDEG}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = m_c, .Angle = m_c_AngleDEG}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 5 'Kreis Innen
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None}
            Case 6 'Kreis Rand
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = m_E, .Angle = m_E_AngleDEG}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 7 'Kreis Ecke
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = m_E, .Angle = m_E_AngleDEG}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = m_c, .Angle = m_c_AngleDEG}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 8 'Innenecke zweier Flächen
                m_PerimeterModel = New InternalCornerModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner}
                ' The internal corner gets edges with zero distance and zero angle. Only their
                ' directions come from the PL flags.
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 9 'Wandende
                ' Here the arguments are passed as m_B then m_A, the reverse of the rectangle
                ' cases, and m_a1 feeds ReducedWallthickness instead of x1. There is no y1 or
                ' EdgeY for this case.
                m_PerimeterModel = New WallendModel(m_B, m_A) With {.DesignCode = Me.DesignCode, .ReducedWallthickness = Me.m_a1, .EdgeType = EEdgeType.Edge}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 10 'Ovale
                m_PerimeterModel = New OvalModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
        End Select
        ' Example: with m_d = 0.25 and m_cSSH = 0.03, dm becomes 0.22. Without a shear head, dm is
        ' 0.25.
        If Me.m_WithSteelShearHead Then
            ' DirectCast throws InvalidCastException if the model built above does not derive from
            ' PerimeterBaseModel. It is needed because dm and IsBladeColumn are reached only
            ' through that base type.
            DirectCast(m_PerimeterModel, PerimeterBaseModel).dm = m_d - m_cSSH
        Else
            DirectCast(m_PerimeterModel, PerimeterBaseModel).dm = m_d
        End If

        DirectCast(m_PerimeterModel, PerimeterBaseModel).IsBladeColumn = Me.m_IsBladeColumn 'VRd_max Flachgründung/Pfahlgründung ist anders
        ' aIsBladeColumn and bIsBladeColumn are set directly on m_PerimeterModel, with no cast.
        m_PerimeterModel.aIsBladeColumn = Me.aIsBladeColumn
        m_PerimeterModel.bIsBladeColumn = Me.bIsBladeColumn
        'Alternatives Model mit Öffnungen
        If Me.Öffnungen.Count > 0 Then
            ' The index runs from 1 to Count, so Öffnungen is read 1-based. Each entry becomes an
            ' opening centred at (xM, yM) with sizes dx and dy, added to the newly created model.
            For i% = 1 To Me.Öffnungen.Count
                Dim O As New OpeningModel With {.Center = New Vector2D(Me.Öffnungen(i%).xM, Me.Öffnungen(i%).yM), .dx = Me.Öffnungen(i%).dx, .dy = Me.Öffnungen(i%).dy}
                m_PerimeterModel.Openings.Add(O)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the u0 model. Every case uses EdgeType None and creates no EdgeX or EdgeY, so edge,
    ''' corner and wall-end positions are modelled as if the column stood inside the slab. Circle
    ''' cases keep CircleModel, and the wall end becomes a plain rectangle.
    ''' </summary>
    Protected Sub CreateGeometryModel_u0()

        Select Case m_Fall
            Case 1 'Rechteck mitte
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 2 'Rechteck Rand senkrecht zur x-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 3 'Rechteck Rand senkrecht zur y-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 4 'Rechteck Innenecke
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 5 'Kreis Innen
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None}
            Case 6 'Kreis Rand
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None}
            Case 7 'Kreis Ecke
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None}
            Case 8 'Innenecke zweier Flächen
                ' The internal corner becomes a square of side m_A, with x1 and y1 both set to
                ' m_a1, so m_B and m_b1 play no part here.
                m_PerimeterModel = New RectangleModel(m_A, m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_a1}
            Case 9 'Wandende
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 10 'Ovale
                m_PerimeterModel = New OvalModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
        End Select

        ' dm is always m_d here: there is no steel shear head reduction, and the blade-column
        ' flags are not copied in this variant.
        DirectCast(m_PerimeterModel, PerimeterBaseModel).dm = m_d

        'Alternatives Model mit Öffnungen
        If Me.Öffnungen.Count > 0 Then
            For i% = 1 To Me.Öffnungen.Count
                Dim O As New OpeningModel With {.Center = New Vector2D(Me.Öffnungen(i%).xM, Me.Öffnungen(i%).yM), .dx = Me.Öffnungen(i%).dx, .dy = Me.Öffnungen(i%).dy}
                m_PerimeterModel.Openings.Add(O)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the model for u0_VRd_max. Edge and corner types are kept, but every EdgeModel has
    ''' zero distance and zero angle, so the perimeter is cut right at the column face on the edge
    ''' side. Only the PL flags choose the side.
    ''' </summary>
    Protected Sub CreateGeometryModel_u0_VRd_max()

        Select Case m_Fall
            Case 1 'Rechteck mitte
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
            Case 2 'Rechteck Rand senkrecht zur x-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = Me.m_a1, .y1 = Me.m_b1}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 3 'Rechteck Rand senkrecht zur y-Achse
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = Me.m_a1, .y1 = Me.m_b1}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 4 'Rechteck Innenecke
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner, .x1 = Me.m_a1, .y1 = Me.m_b1}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 5 'Kreis Innen
                m_PerimeterModel = New CircleModel(m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None}
            Case 6 'Kreis Rand
                ' Replaces the circle with a square of the same area, taking m_A as the diameter
                ' as the formula implies. For example, m_A = 0.40 gives pi/4 * 0.16 = 0.1257 and a
                ' side of sqrt(0.1257) = 0.3545. That side is also used for x1 and y1.
                Dim aq# = Math.Sqrt(Math.PI / 4 * m_A ^ 2) 'Quadrat gleicher Fläche
                ' The square lets the edge logic of RectangleModel be used, since a CircleModel
                ' edge case is not used in this variant.
                m_PerimeterModel = New RectangleModel(aq#, aq#) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = aq#, .y1 = aq#}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 7 'Kreis Ecke
                ' Same equal-area square as the circle edge case, but it gets the Corner type and
                ' both zero-distance edges.
                Dim bq# = Math.Sqrt(Math.PI / 4 * m_A ^ 2) 'Quadrat gleicher Fläche
                m_PerimeterModel = New RectangleModel(bq#, bq#) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner, .x1 = bq#, .y1 = bq#}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 8 'Innenecke zweier Flächen
                ' Unlike the full model, which passes m_A and m_B, this variant uses a square
                ' internal corner of side m_A.
                m_PerimeterModel = New InternalCornerModel(m_A, m_A) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Corner}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                m_PerimeterModel.EdgeY = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
                If PL.Rand_Rechts Then m_PerimeterModel.EdgeY.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeY.Direction = EMathDirection.Negative
            Case 9 'Wandende
                ' The wall end becomes an ordinary RectangleModel with an Edge type and a
                ' zero-distance EdgeX, instead of WallendModel with its reduced wall thickness.
                m_PerimeterModel = New RectangleModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.Edge, .x1 = Me.m_a1, .y1 = Me.m_b1}
                m_PerimeterModel.EdgeX = New EdgeModel With {.r = 0.0R, .Angle = 0.0R}
                If PL.Rand_Oben Then m_PerimeterModel.EdgeX.Direction = EMathDirection.Positive Else m_PerimeterModel.EdgeX.Direction = EMathDirection.Negative
            Case 10 'Ovale
                m_PerimeterModel = New OvalModel(m_A, m_B) With {.DesignCode = Me.DesignCode, .EdgeType = EEdgeType.None, .x1 = Me.m_a1, .y1 = Me.m_b1}
        End Select

        DirectCast(m_PerimeterModel, PerimeterBaseModel).dm = m_d

        'Alternatives Model mit Öffnungen
        If Me.Öffnungen.Count > 0 Then
            For i% = 1 To Me.Öffnungen.Count
                Dim O As New OpeningModel With {.Center = New Vector2D(Me.Öffnungen(i%).xM, Me.Öffnungen(i%).yM), .dx = Me.Öffnungen(i%).dx, .dy = Me.Öffnungen(i%).dy}
                m_PerimeterModel.Openings.Add(O)
            Next
        End If
    End Sub

    ''' <summary>
    ''' After MyBase.New returns, the constructor sets the delegate and the default switches.
    ''' Derived code can adjust them before any geometry is built.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        ' This is the only place in this part of the class that assigns the delegate. After a
        ' swap, it keeps pointing at whatever method was assigned last.
        Me.CreateGeometryModelAction = AddressOf Me.CreateGeometryModel 'Abweichendes Modell erzeugen
        m_IsSigma0Auto = True
        m_DesignCode = "ETAD"
        m_DistanceFactor_ua = 1.5
        m_IsSoilPressureIterative = False
        m_DIN4149 = False
        m_PerimeterID = "ucrit"
        m_LimitZoneC1_0d = False
        m_UseBottomPlateWithBETA_red = False
        m_allowRefreshPerimeterUa = False
        m_WithSteelShearHead = False
        m_IsSharedCriticalSectionAllowed = False
        m_IsFirstCalculationVariant = False
        m_ConsiderCollapseReinforcementForVRds = False
        CalculationMinimumBarlengthsAccordingBooklet600 = False
        ' The value of min_BETA_red matches the 1.1 noted for the field above. It is set after the
        ' other defaults and does not depend on them.
        min_BETA_red = 1.1
    End Sub

#Region "ITAResult"
    ''' <summary>
    ''' This is an auto-implemented property, so it reads 0.0 until something assigns it.
    ''' </summary>
    Public Property ShearSlendernessSteelShearHead As Double

#End Region

End Class
