Imports SOLRITO.Contracts
Imports SOLRITO.Project

''' <summary>
''' Fields of the SIA 262:2013 calculation, and the indices its result arrays are read with.
''' </summary>
Partial Public Class SIA2622013Calculation

    ''' <summary>Anchor-head term of the rail length; the same band formula takes 80 in DesignCodeMethodBase and Ec2FraCalculation.</summary>
    Private Const dAk As Integer = 80

    ''' <summary>Indices of m_kr, as written by Calculation_VRdc (eSIA262_Value e_ucrit, e_VRdmax, e_ua).</summary>
    Private Enum eKr
        ''' <summary>
        ''' Each member takes its value from EnumDictionary.eSIA262_Value, so these indices follow
        ''' that enumeration if its numbers change; m_kr needs an upper bound at least as large as
        ''' the largest of the three, or reading it throws an IndexOutOfRangeException.
        ''' </summary>
        c = EnumDictionary.eSIA262_Value.e_ucrit
        max = EnumDictionary.eSIA262_Value.e_VRdmax
        out = EnumDictionary.eSIA262_Value.e_ua
    End Enum

    ''' <summary>Index of m_VRdc for the critical perimeter.</summary>
    Private Enum eUcrit
        ''' <summary>
        ''' InnerZoneCAs has the same value as eKr.c, since both are e_ucrit, so m_VRdc and m_kr are
        ''' read at the same position for the critical perimeter.
        ''' </summary>
        InnerZoneCAs = EnumDictionary.eSIA262_Value.e_ucrit
    End Enum

    ''' <summary>
    ''' Compared with m_InnerPerimeterOptions in approximation level 2. No inner perimeter option of
    ''' SIA2622013CalcOption is user defined, so the value lies outside theirs and rs = 0.22 l holds for every option.
    ''' </summary>
    Private Enum eInnerPerimeterOptions
        ''' <summary>
        ''' m_InnerPerimeterOptions holds 0 until it is assigned, so before that the comparison with
        ''' -1 is false as well.
        ''' </summary>
        UserDefined = -1
    End Enum

    ''' <summary>
    ''' Every Double field starts at 0, and VB Double division by a field still at 0 gives Infinity
    ''' or NaN rather than an exception, so a missed assignment shows up as an odd result instead of
    ''' an error.
    ''' </summary>
    Private m_a0d_x As Double
    Private m_a0d_y As Double
    Private m_ax As Double
    Private m_Asres As Double
    Private m_A_sw_min As Double
    Private m_bs As Double
    Private m_bsx As Double
    Private m_bsy As Double
    Private m_Cost As Double
    Private m_cSSH As Double
    Private m_cv_Factor As Double
    Private m_deltaVEdSigma0_qD As Double
    Private m_deltaVEdSigma0_qD_a As Double
    Private m_deltaVEdSlab As Double
    Private m_deltaVEdSlab_a As Double
    Private m_dintx As Double
    Private m_dinty As Double
    Private m_dmMin As Double
    Private m_dm_red As Double
    Private m_dm_x As Double
    Private m_dm_x_Input As Double
    Private m_dm_y As Double
    Private m_dm_y_Input As Double
    Private m_dv As Double
    Private m_dv_Input As Double
    Private m_dv_red As Double
    Private m_erf_roh_x As Double
    Private m_erf_roh_y As Double
    Private m_Es As Double
    Private m_fbd As Double
    Private m_fsd As Double
    Private m_hA_PenetrationDepth As Double
    Private m_HDBfsd As Double
    Private m_InnerPerimeterOption_eOutOfCenterX As Double
    Private m_InnerPerimeterOption_eOutOfCenterY As Double
    Private m_InnerPerimeterOption_MEdx As Double
    Private m_InnerPerimeterOption_MEdy As Double
    Private m_ke As Double
    Private m_ke_dyn As Double
    Private m_ke_out_prov As Double
    Private m_ke_out_req As Double
    Private m_ke_red As Double
    Private m_kg As Double
    Private m_k_beta As Double
    Private m_lx As Double
    Private m_lx_SingleFundation As Double
    Private m_ly As Double
    Private m_ly_SingleFundation As Double
    ''' <summary>
    ''' m_l_bar_x and m_l_bar_y, and their _Slablength versions, each have a String field of the
    ''' same name with _Formula added, declared further down; the number and the text are separate
    ''' fields, so only the code that sets both keeps them in agreement.
    ''' </summary>
    Private m_l_bar_x As Double
    Private m_l_bar_x_Slablength As Double
    Private m_l_bar_y As Double
    Private m_l_bar_y_Slablength As Double
    Private m_maxls As Double
    Private m_maxVRdres As Double
    Private m_max_roh_x As Double
    Private m_max_roh_y As Double
    Private m_min_roh_x As Double
    Private m_min_roh_y As Double
    Private m_mRd_x As Double
    Private m_mRd_y As Double
    Private m_mSd_x_Input As Double
    Private m_mSd_y_Input As Double
    Private m_Omega_x As Double
    Private m_Omega_y As Double
    ''' <summary>
    ''' m_PreFactorManually pairs with the flag m_IsPreFactorManually, as _ScaleFactorManually pairs
    ''' with _IsScaleFactorManually; both flags start False.
    ''' </summary>
    Private m_PreFactorManually As Double
    Private m_PreFactorMaxVRdc As Double
    Private m_PsiX As Double
    Private m_PsiY As Double
    Private m_reqAs As Double
    Private m_roh_x As Double
    Private m_roh_y As Double
    Private m_rsx_Input As Double
    Private m_rsy_Input As Double
    Private m_rs_x As Double
    Private m_rs_y As Double
    Private m_SigmaSd As Double
    Private m_sintx As Double
    Private m_sinty As Double
    Private m_tau_cd As Double
    Private m_ua As Double
    Private m_uint As Double
    Private m_Vdres As Double
    Private m_Vd_s As Double
    Private m_Vd_s_x As Double
    Private m_Vd_s_y As Double
    Private m_VEddynMax_Input As Double
    Private m_VEddynMin_Input As Double
    Private m_VEd_AA As Double
    Private m_VEd_AA_DIV_VRdc_AA As Double
    Private m_VEd_Input As Double
    Private m_VRdc_AA As Double
    Private m_VRdc_Vd As Double
    Private m_zcf As Double
    Private m_zdf As Double
    Private m_zdf_Limit As Double
    ''' <summary>
    ''' _ScaleFactorManually has the underscore prefix rather than m_, so a search for
    ''' m_ScaleFactorManually finds nothing.
    ''' </summary>
    Private _ScaleFactorManually As Double
    ''' <summary>
    ''' From here, a group repeats for each of the eight suffixes 10, 12, 14, 16, 18, 20, 24 and 25:
    ''' m_reqAs_N with its _x and _y, and m_SigmaSd_N with its _x and _y, six Doubles per suffix.
    ''' The two Booleans of each suffix follow among the Booleans below, so a new suffix needs all
    ''' eight fields.
    ''' </summary>
    Private m_reqAs_10 As Double
    Private m_reqAs_10_x As Double
    Private m_reqAs_10_y As Double
    Private m_SigmaSd_10 As Double
    Private m_SigmaSd_10_x As Double
    Private m_SigmaSd_10_y As Double
    Private m_reqAs_12 As Double
    Private m_reqAs_12_x As Double
    Private m_reqAs_12_y As Double
    Private m_SigmaSd_12 As Double
    Private m_SigmaSd_12_x As Double
    Private m_SigmaSd_12_y As Double
    Private m_reqAs_14 As Double
    Private m_reqAs_14_x As Double
    Private m_reqAs_14_y As Double
    Private m_SigmaSd_14 As Double
    Private m_SigmaSd_14_x As Double
    Private m_SigmaSd_14_y As Double
    Private m_reqAs_16 As Double
    Private m_reqAs_16_x As Double
    Private m_reqAs_16_y As Double
    Private m_SigmaSd_16 As Double
    Private m_SigmaSd_16_x As Double
    Private m_SigmaSd_16_y As Double
    Private m_reqAs_18 As Double
    Private m_reqAs_18_x As Double
    Private m_reqAs_18_y As Double
    Private m_SigmaSd_18 As Double
    Private m_SigmaSd_18_x As Double
    Private m_SigmaSd_18_y As Double
    Private m_reqAs_20 As Double
    Private m_reqAs_20_x As Double
    Private m_reqAs_20_y As Double
    Private m_SigmaSd_20 As Double
    Private m_SigmaSd_20_x As Double
    Private m_SigmaSd_20_y As Double
    Private m_reqAs_24 As Double
    Private m_reqAs_24_x As Double
    Private m_reqAs_24_y As Double
    Private m_SigmaSd_24 As Double
    Private m_SigmaSd_24_x As Double
    Private m_SigmaSd_24_y As Double
    Private m_reqAs_25 As Double
    Private m_reqAs_25_x As Double
    Private m_reqAs_25_y As Double
    Private m_SigmaSd_25 As Double
    Private m_SigmaSd_25_x As Double
    Private m_SigmaSd_25_y As Double
    Private m_ApproximationLevel As Integer
    Private m_ds_Limit As Integer
    Private m_MostGrainSize As Integer
    Private m_nc As Integer
    Private m_reinforcementInclination As Integer
    ''' <summary>
    ''' Every Boolean field starts False, so each option stays off until it is set.
    ''' </summary>
    Private m_allowRefreshPerimeterUa As Boolean
    Private m_IsArt03 As Boolean
    Private m_IsAsres_necessary As Boolean
    Private m_IsFirstCalculationVariant As Boolean
    Private m_IsMinimumReinforcement As Boolean
    Private m_IsPreFactorManually As Boolean
    Private m_IsReinforcementInsteadSecuring As Boolean
    Private m_IsReinforcementToEnsureTheDeformationCapacity As Boolean
    Private m_IsSharedCriticalSectionAllowed As Boolean
    Private m_IsSigma0Auto As Boolean
    Private m_IsUaRequired As Boolean
    Private m_IsVdsLEVdDiv2 As Boolean
    Private m_LimitZoneC1_0d As Boolean
    Private m_ShowMessage As Boolean
    Private m_WithSteelShearHead As Boolean
    Private m_InnerPerimeterOption_IsMoment As Boolean
    Private _IsScaleFactorManually As Boolean
    ''' <summary>
    ''' m_IsDynamicDecisive_N and m_IsOnlySteelContributing_N complete the per-suffix groups begun
    ''' at m_reqAs_10, in the same suffix order.
    ''' </summary>
    Private m_IsDynamicDecisive_10 As Boolean
    Private m_IsOnlySteelContributing_10 As Boolean
    Private m_IsDynamicDecisive_12 As Boolean
    Private m_IsOnlySteelContributing_12 As Boolean
    Private m_IsDynamicDecisive_14 As Boolean
    Private m_IsOnlySteelContributing_14 As Boolean
    Private m_IsDynamicDecisive_16 As Boolean
    Private m_IsOnlySteelContributing_16 As Boolean
    Private m_IsDynamicDecisive_18 As Boolean
    Private m_IsOnlySteelContributing_18 As Boolean
    Private m_IsDynamicDecisive_20 As Boolean
    Private m_IsOnlySteelContributing_20 As Boolean
    Private m_IsDynamicDecisive_24 As Boolean
    Private m_IsOnlySteelContributing_24 As Boolean
    Private m_IsDynamicDecisive_25 As Boolean
    Private m_IsOnlySteelContributing_25 As Boolean
    ''' <summary>
    ''' The String fields start as Nothing until assigned, so calling a String method on one before
    ''' that throws a NullReferenceException.
    ''' </summary>
    Private m_ductilityClass As String
    Private m_l_bar_x_Formula As String
    Private m_l_bar_y_Formula As String
    Private m_l_bar_x_Slablength_Formula As String
    Private m_l_bar_y_Slablength_Formula As String
    Private m_PerimeterID As String
    ''' <summary>
    ''' The arrays stay Nothing until allocated, and each is its own object, so allocating m_kr does
    ''' not allocate m_kr_x or m_kr_y, and the same holds for m_VRdc and its _x and _y arrays.
    ''' </summary>
    Private m_kr() As Double
    Private m_kr_x() As Double
    Private m_kr_y() As Double
    Private m_mSd_x() As Double
    Private m_mSd_y() As Double
    Private m_Psi_x() As Double
    Private m_Psi_y() As Double
    Private m_VRdc() As Double
    Private m_VRdc_x() As Double
    Private m_VRdc_y() As Double
    ''' <summary>
    ''' m_SteelShearHead stays Nothing until it is assigned, separately from m_WithSteelShearHead
    ''' and m_cSSH.
    ''' </summary>
    Private m_SteelShearHead As ISSHProperties
    Private m_InnerPerimeterOptions As SIA2622013CalcOption.InnerPerimeterOptions

    ''' <summary>
    ''' zcf and zdf expose m_zcf and m_zdf read-only through IAnchorDistanceZoneC, so callers see 0
    ''' until a calculation step sets the fields.
    ''' </summary>
    Public ReadOnly Property zcf As Double Implements IAnchorDistanceZoneC.zcf
        Get
            Return m_zcf
        End Get
    End Property

    ''' <summary>
    ''' This returns m_zdf alone; m_zdf_Limit is a separate field that this property does not read.
    ''' </summary>
    Public ReadOnly Property zdf As Double Implements IAnchorDistanceZoneC.zdf
        Get
            Return m_zdf
        End Get
    End Property

End Class
