Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.DependencyRules
Imports SOLRITO.Project
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Material
Imports SOLRITO.Contracts.ComplexAnchorReinforcement
Imports SOLRITO.Contracts.Calculation.Perimeter

<Serializable>
Partial Public Class SIA2622013Calculation
    Inherits DesignCodeMethodBase
    Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IAnchorDistanceZoneC

    ''' <summary>
    ''' This one instance answers the inner, outer and overall result interfaces at once. Many
    ''' members are Private and reachable only through those interfaces. Arrays are returned by
    ''' reference, so callers see, and can alter, the live calculation state.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property Psi_x As Double()
        Get
            ' The array itself is returned, not a copy, so callers read the same five slots that
            ' the constructor allocates. The interface member PsiX hands out this same array. The
            ' interface member Psi_x is answered instead by the separate scalar m_PsiX, so the two
            ' Psi_x names hold unrelated values.
            Return m_Psi_x
        End Get
    End Property
    ''' <summary>
    ''' This is the y counterpart of Psi_x. The public property and the interface member PsiY share
    ''' m_Psi_y, while the interface member Psi_y reads the scalar m_PsiY.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property Psi_y As Double()
        Get
            Return m_Psi_y
        End Get
    End Property

    ''' <summary>
    ''' m_kr_x is a five-element array separate from m_kr. The kr_VRd_max, kr_VRdc and kr_VRdc_out
    ''' interface members index m_kr, not this array. The interface member Kr_x returns this same
    ''' instance.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property kr_x As Double()
        Get
            Return m_kr_x
        End Get
    End Property

    ''' <summary>
    ''' This is the y counterpart of kr_x. It shares m_kr_y with the interface member Kr_y and has
    ''' no link to m_kr.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property kr_y As Double()
        Get
            Return m_kr_y
        End Get
    End Property
    ''' <summary>
    ''' This returns the live m_mSd_x array, the same instance handed out through the interface
    ''' member MSd_x. A write through either route is therefore seen by both.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property msd_x As Double()
        Get
            Return m_mSd_x
        End Get
    End Property
    ''' <summary>
    ''' This is the y counterpart of msd_x and shares m_mSd_y with the interface member MSd_y.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property msd_y As Double()
        Get
            Return m_mSd_y
        End Get
    End Property

    ''' <summary>
    ''' m_VRdc_x is also returned through the interface member VRdc_x. Its element at index 1
    ''' decides which text VRdc_max_Formula prints, so changing how that slot is filled changes the
    ''' report.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property VRdc_x As Double()
        Get
            Return m_VRdc_x
        End Get
    End Property
    ''' <summary>
    ''' This is the y counterpart of VRdc_x. Unlike m_VRdc_x, no formula text in this class depends
    ''' on its contents.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property VRdc_y As Double()
        Get
            Return m_VRdc_y
        End Get
    End Property
    ''' <summary>
    ''' This is a plain scalar getter that implements no interface member. Omega_y below is its y
    ''' counterpart.
    ''' </summary>
    Public ReadOnly Property Omega_x As Double
        Get
            Return m_Omega_x
        End Get
    End Property

    Public ReadOnly Property Omega_y As Double
        Get
            Return m_Omega_y
        End Get
    End Property
    ''' <summary>
    ''' The interface member msd_x is answered here by the scalar m_mRd_x, not by the m_mSd_x
    ''' array behind the public msd_x property.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property mRd_x As Double
        Get
            Return m_mRd_x
        End Get
    End Property
    ''' <summary>
    ''' The interface member msd_y is answered by m_mRd_y, as with mRd_x above.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property mRd_y As Double
        Get
            Return m_mRd_y
        End Get
    End Property
    ''' <summary>
    ''' req_As reads the single m_AsC. The members behind reqAs_10 to reqAs_25 hold one value per
    ''' listed size instead.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property req_As As Double
        Get
            Return m_AsC
        End Get
    End Property

    ''' <summary>
    ''' The x and y minimum ratios are kept apart from m_min_roh_Mx and m_min_roh_My, which the
    ''' MinRhoMomentsX and MinRhoMomentsY interface members report.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property min_roh_x As Double
        Get
            Return m_min_roh_x
        End Get
    End Property
    ''' <summary>
    ''' This is the y counterpart of min_roh_x and has no link to the moment-based ratios.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property min_roh_y As Double
        Get
            Return m_min_roh_y
        End Get
    End Property
    ''' <summary>
    ''' Shadows hides any base-class member of this name. A reference typed as the base class still
    ''' reaches the base member, while a reference typed as this class or as the interface reaches
    ''' m_VRdc_Vd.
    ''' </summary>
    Public Shadows ReadOnly Property VRdc_Vd As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdc_Vd
        Get
            Return m_VRdc_Vd
        End Get
    End Property
    ''' <summary>
    ''' ke_req and ke_prov are reported only through the outer interface. Neither is used by
    ''' PerimeterLength_1, which scales by the inherited ke instead.
    ''' </summary>
    Public ReadOnly Property ke_req As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).ke_req
        Get
            Return m_ke_out_req
        End Get
    End Property

    ''' <summary>
    ''' The provided value pairs with ke_req above. The two are stored separately, and nothing in
    ''' this class compares them.
    ''' </summary>
    Public ReadOnly Property ke_prov As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).ke_prov
        Get
            Return m_ke_out_prov
        End Get
    End Property


    ''' <summary>
    ''' This member is Private, so callers reach it only through the interface. The public
    ''' IsReinforcementInsteadSecuring property further down reads and writes the same
    ''' m_IsReinforcementInsteadSecuring.
    ''' </summary>
    Private ReadOnly Property IsReinforcementInsteadSecuring_1 As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsReinforcementInsteadSecuring
        Get
            Return m_IsReinforcementInsteadSecuring
        End Get
    End Property
    ''' <summary>
    ''' Three members implement a PerimeterType, each with a different source. This one serves the
    ''' inner interface from m_InnerPerimeterType, PerimeterType_1 serves the outer interface from
    ''' m_OuterPerimeterType, and PerimeterType_2 serves the overall result from
    ''' MyBase.PerimeterType. The value a caller sees depends on which interface it holds.
    ''' </summary>
    Public ReadOnly Property PerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_InnerPerimeterType
        End Get
    End Property
    ''' <summary>
    ''' m_ucrit is also a factor in both equality tests inside VRdc_max_Formula, so changing it
    ''' moves which formula text is chosen.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UCrit
        Get
            Return m_ucrit
        End Get
    End Property
    ''' <summary>
    ''' The interface length is the base ucrit scaled by ke. For example, ucrit 2000 with ke 0.9
    ''' gives 1800. It reads MyBase.ucrit, not the m_ucrit returned by UCrit.
    ''' </summary>
    Private ReadOnly Property PerimeterLength As Double Implements IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterLength
        Get
            Return MyBase.ucrit * ke
        End Get
    End Property

    ''' <summary>
    ''' The available length comes from m_lsExisting and the required one from erf_ls_HDB. The
    ''' dynamic required length is reported separately by erf_ls_dyn.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).LsAvailable
        Get
            Return m_lsExisting
        End Get
    End Property

    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).LsReq
        Get
            Return erf_ls_HDB
        End Get
    End Property
    ''' <summary>
    ''' This serves the outer interface from m_OuterPerimeterType. The inner PerimeterType above
    ''' describes how the three PerimeterType members differ.
    ''' </summary>
    Private ReadOnly Property PerimeterType_1 As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_OuterPerimeterType
        End Get
    End Property

    ''' <summary>
    ''' UAvailable reports m_vorh_ua, while UReq reports m_ua. Only m_ua feeds the outer
    ''' PerimeterLength_1.
    ''' </summary>
    Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UAvailable
        Get
            Return m_vorh_ua
        End Get
    End Property

    ''' <summary>
    ''' For example, m_ua 3000 with ke 0.85 makes the outer PerimeterLength 2550, whatever
    ''' UAvailable holds.
    ''' </summary>
    Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UReq
        Get
            Return m_ua
        End Get
    End Property

    ''' <summary>
    ''' DvOut returns m_dv_red unchanged. Unlike Dv, it never adds the steel shear head penetration
    ''' depth.
    ''' </summary>
    Public ReadOnly Property DvOut As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DvOut
        Get
            Return m_dv_red
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Private ReadOnly Property PerimeterLength_1 As Double Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterLength
        Get
            ' The outer length is the required perimeter m_ua scaled by ke, the same scaling
            ' as the inner length.
            Return m_ua * ke
        End Get
    End Property
    ''' <summary>
    ''' Returning Me means the inner view shares every field with the outer and overall views,
    ''' with no separate snapshot.
    ''' </summary>
    Public Shadows ReadOnly Property InnerPerimeter As IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType) Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).InnerPerimeter
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Like InnerPerimeter, this returns Me, so outer results come from the same fields. Shadows
    ''' hides the base member of this name for references typed as this class.
    ''' </summary>
    Public Shadows ReadOnly Property OuterPerimeter As IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType) Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).OuterPerimeter
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' This member is Private and reached only through the overall interface. It passes the
    ''' inherited PerimeterType through, not either of the two stored perimeter types.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Private ReadOnly Property PerimeterType_2 As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return MyBase.PerimeterType
        End Get
    End Property
    ''' <summary>
    ''' This reads Is_As_necessary, which is a different member from the m_IsAsres_necessary behind
    ''' IsAsres_necessary.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Private ReadOnly Property AsNecessary As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).AsNecessary

        Get
            Return Is_As_necessary
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Private ReadOnly Property SOLRITOArt_1 As SOLRITO.Contracts.EnumDictionary.HDBArt Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).HDBArt
        Get
            Return HDBArt
        End Get
    End Property
    ''' <summary>
    ''' The same m_WithSteelShearHead decides whether Dv adds m_hA_PenetrationDepth. The constructor
    ''' starts it at False.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Private ReadOnly Property WidthSteelShearHead As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).WidthSteelShearHead
        Get
            Return m_WithSteelShearHead
        End Get
    End Property

    ''' <summary>
    ''' RsX and RsY return m_rs_x and m_rs_y directly, with no adjustment.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property RsX As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).RsX
        Get
            Return m_rs_x
        End Get
    End Property
    <System.ComponentModel.Browsable(True)>
    Public ReadOnly Property RsY As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).RsY
        Get
            Return m_rs_y
        End Get
    End Property
    ''' <summary>
    ''' Bs, bsx and bsy each return their stored field unchanged.
    ''' </summary>
    Public ReadOnly Property Bs As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Bs
        Get
            Return m_bs
        End Get
    End Property
    Public ReadOnly Property bsx As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).bsx
        Get
            Return m_bsx
        End Get
    End Property
    Public ReadOnly Property bsy As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).bsy
        Get
            Return m_bsy
        End Get
    End Property

    ''' <summary>
    ''' m_VRdc is the same array that the private VRd_c member returns. DynUCritValue1 and
    ''' DynUCritValue2 divide by its eUcrit.InnerZoneCAs slot, so a zero there turns those ratios
    ''' into Infinity or NaN.
    ''' </summary>
    Public ReadOnly Property VRdc As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdc
        Get
            Return m_VRdc
        End Get
    End Property

    ''' <summary>
    ''' Negative steel shares are reported as 0.
    ''' </summary>
    Public ReadOnly Property Vds As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Vds
        Get
            Return Math.Max(0, m_Vd_s)
        End Get
    End Property
    Public ReadOnly Property AsErf As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).AsErf
        Get
            Return 0.0
        End Get
    End Property
    ''' <summary>
    ''' The interface Fsd follows whatever the public fsd setter last stored, so after that setter
    ''' is called it can differ from FsdSolrito.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Private ReadOnly Property Fsd_1 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Fsd
        Get
            Return m_fsd
        End Get
    End Property
    Public ReadOnly Property FsdSolrito As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).FsdSolrito
        Get
            Return m_HDBfsd
        End Get
    End Property

    Public ReadOnly Property L As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).L
        Get
            Return m_l
        End Get
    End Property
    Public ReadOnly Property Lu As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Lu
        Get
            Return m_lu
        End Get
    End Property
    ''' <summary>
    ''' These four values are the deductions subtracted by the two Vd_Minus properties. The plain
    ''' pair feeds Vd_Minus_deltaVd and the _a pair feeds Vd_Minus_deltaVd_a.
    ''' </summary>
    Public ReadOnly Property deltaVEdSigma0_qD As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).deltaVEdSigma0_qD
        Get
            Return m_deltaVEdSigma0_qD
        End Get
    End Property
    Public ReadOnly Property deltaVEdSlab As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).deltaVEdSlab
        Get
            Return m_deltaVEdSlab
        End Get
    End Property

    Public ReadOnly Property deltaVEdSigma0_qD_a As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).deltaVEdSigma0_qD_a
        Get
            Return m_deltaVEdSigma0_qD_a
        End Get
    End Property
    Public ReadOnly Property deltaVEdSlab_a As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).deltaVEdSlab_a
        Get
            Return m_deltaVEdSlab_a
        End Get
    End Property
    ''' <summary>
    ''' m_tau_cd is also the factor tested in the 3.5 branch of VRdc_max_Formula.
    ''' </summary>
    Public ReadOnly Property TauCd As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).TauCd
        Get
            Return m_tau_cd
        End Get
    End Property
    ''' <summary>
    ''' The text is rebuilt from the current fields on every read. For example, with m_IsArt03
    ''' False, m_PreFactorMaxVRdc 0.6, no 3.5 match and m_cv_Factor 1.0, the result is the general
    ''' template with "0.6" in front and nothing prepended.
    ''' </summary>
    Public ReadOnly Property VRdc_max_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdc_max_Formula
        Get
            ' The empty start value is always replaced by the general String.Format before any
            ' branch runs.
            Dim formula As String = String.Empty
            Dim BL As Func(Of String) = Function() " "
            ' The </BOT/…/> and </SYM/…/> tags are the report's own markup. BL() supplies a
            ' single space between factors. The format "0.0#" prints 0.6 as "0.6" and 0.65 as
            ' "0.65".
            formula = String.Format("{1:0.0#}{0}k</BOT/r/>{0}</SYM/t/></BOT/cd/>{0}d</BOT/v/>{0}u{0}k</BOT/e/>", BL(), m_PreFactorMaxVRdc)
            ' The two special cases exclude each other. When m_IsArt03 is True the 3.5 test is
            ' never tried, and when the 4 MPa test then fails the general prefactor text stays.
            If m_IsArt03 Then
                ' The short "4 MPa" text is chosen only when VRdc_x(1) matches 4 × dv × ucrit
                ' × ke within an absolute 0.001. If the calculation changes how index 1 is
                ' produced, the report silently keeps the prefactor text instead.
                If Math.Abs(m_VRdc_x(1) - 4.0 * m_dv * m_ucrit * m_ke) < 0.001 Then
                    ' Compared with the general text, this one leaves out the prefactor and the
                    ' k_r and tau_cd factors and keeps only d_v, u and k_e.
                    formula = String.Format("4[MPa]x d</BOT/v/>{0}u{0}k</BOT/e/>", BL(), m_PreFactorMaxVRdc)
                End If
            ElseIf Math.Abs(m_VRdc_x(1) - 3.5 * m_tau_cd * m_dv * m_ucrit * m_ke) < 0.001 Then
                ' The fixed 3.5 is passed in place of m_PreFactorMaxVRdc, and this template has no
                ' k_r factor.
                formula = String.Format("{1:0.0#}{0}</SYM/t/></BOT/cd/>{0}d</BOT/v/>{0}u{0}k</BOT/e/>", BL(), 3.5)
            End If
            ' A factor of 0.98 or more is treated as no reduction and left out of the text.
            ' Smaller factors are prepended with one decimal, so 0.8 appears as "0.8 × …".
            If m_cv_Factor < 0.98 Then
                ' The factor goes in front of the whole text. Because the format keeps one
                ' decimal, a factor of 0.97 passes the test but prints as "1.0".
                formula = String.Format("{0:0.0} </SYM/#180/> ", m_cv_Factor) & formula
            End If

            Return formula
        End Get
    End Property
    ''' <summary>
    ''' Like VRdc_max_Formula, this text is rebuilt on each read. It depends only on m_IsArt03,
    ''' m_SlabTyp and m_cv_Factor.
    ''' </summary>
    Public ReadOnly Property VRds_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRds_Formula
        Get

            Dim formula As String = String.Empty
            Dim BL As Func(Of String) = Function() " "

            ' m_IsArt03 picks between two templates. They differ in their strength term, and only
            ' the first can carry the trailing divisor.
            If m_IsArt03 Then
                formula = String.Format("V</bot/Rd,s/> = m</bot/C/>{0}n</bot/C/>{0}d</bot/A/>² / 4{0}</SYM/p/>{0}f</bot/sd,D/>{0}k</BOT/e/>", BL())
                ' Bottom plates and single foundations get no "/ η" divisor in the printed
                ' formula. All other slab types get it appended.
                If Not (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) Then
                    formula += " / </sym/h/>"
                End If
            Else
                formula = String.Format("V</bot/Rd,s/> = m</bot/C/>{0}n</bot/C/>{0}d</bot/A/>² / 4{0}</SYM/p/>{0}</sym/s/></bot/sd/>{0}k</BOT/e/>", BL())
            End If

            If m_cv_Factor < 0.98 Then
                ' Replace acts on every "= " in the string. This works only while the template
                ' holds a single "= ", right after the left-hand side.
                formula = formula.Replace("= ", String.Format("= {0:0.0} </SYM/#180/> ", m_cv_Factor))
            End If

            ' The trailing " = " is left for the caller to append the numeric value.
            Return formula & " = "

        End Get
    End Property
    ''' <summary>
    ''' Shadows hides the base Dv, so the adjusted value is seen only through this class or the
    ''' interface. AnchorDistanceZoneC and the VRdc_max_Formula checks read m_dv directly and
    ''' therefore leave the penetration depth out.
    ''' </summary>
    Public Shadows ReadOnly Property Dv As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Dv
        Get
            ' With a steel shear head the effective depth grows by the head's penetration
            ' depth. For example, dv 250 plus 50 gives 300. Without a head it is m_dv alone.
            If m_WithSteelShearHead Then
                Return m_dv + m_hA_PenetrationDepth
            Else
                Return m_dv
            End If
        End Get
    End Property
    Public ReadOnly Property Vd_Minus_deltaVd As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Vd_Minus_deltaVd
        Get
            ' Bottom plates subtract only the soil-pressure deduction. Single foundations with
            ' automatic σ0 return m_VEd unchanged. Every other slab type falls to Case Else
            ' and subtracts both the slab and the σ0 deductions from the input load.
            Select Case m_SlabTyp
                ' For example, m_VEd_Input 1000 and m_deltaVEdSigma0_qD 150 give 850.
                ' m_deltaVEdSlab plays no part for this slab type.
                Case EnumDictionary.eSlabTyp.BottomPlate
                    Return m_VEd_Input - m_deltaVEdSigma0_qD
                Case EnumDictionary.eSlabTyp.SingleFoundation
                    If m_IsSigma0Auto Then
                        Return m_VEd
                    Else
                        ' In the manual σ0 case a single foundation uses the same input and
                        ' deduction as a bottom plate, so the two slab types give the same value.
                        Return m_VEd_Input - m_deltaVEdSigma0_qD
                    End If
                Case Else
                    ' For example, m_VEd_Input 1000, m_deltaVEdSlab 100 and m_deltaVEdSigma0_qD
                    ' 150 give 750. No lower bound is applied, so deductions larger than the load
                    ' give a negative result.
                    Return m_VEd_Input - m_deltaVEdSlab - m_deltaVEdSigma0_qD
            End Select
        End Get
    End Property
    Public ReadOnly Property Vd_Minus_deltaVd_a As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Vd_Minus_deltaVd_a
        Get
            ' This mirrors Vd_Minus_deltaVd with the "_a" deductions for the outer perimeter.
            ' Both must stay in step when a slab type is added.
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.BottomPlate
                    Return m_VEd_Input - m_deltaVEdSigma0_qD_a
                Case EnumDictionary.eSlabTyp.SingleFoundation
                    If m_IsSigma0Auto Then
                        ' In the automatic σ0 case the inner and outer values are both m_VEd, so
                        ' the _a deductions make no difference here.
                        Return m_VEd
                    Else
                        Return m_VEd_Input - m_deltaVEdSigma0_qD_a
                    End If
                Case Else
                    Return m_VEd_Input - m_deltaVEdSlab_a - m_deltaVEdSigma0_qD_a
            End Select
        End Get
    End Property

    Private ReadOnly Property PsiX As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Psi_x
        Get
            Return m_PsiX
        End Get
    End Property

    Private ReadOnly Property PsiY As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Psi_y
        Get
            Return m_PsiY
        End Get
    End Property
    Public ReadOnly Property IsUaRequired As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsUaRequired
        Get
            Return m_IsUaRequired
        End Get
    End Property
    ''' <summary>
    ''' This is the private interface route to the same m_IsAsres_necessary that the public
    ''' IsAsres_necessary property reads and writes.
    ''' </summary>
    Private ReadOnly Property IsAsres_necessary_1 As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsAsres_necessary
        Get
            Return m_IsAsres_necessary
        End Get
    End Property
    Public ReadOnly Property Asres As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Asres
        Get
            Return m_Asres
        End Get
    End Property
    Public ReadOnly Property maxVRdres As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).maxVRdres
        Get
            Return m_maxVRdres
        End Get
    End Property

    Public ReadOnly Property Uintres As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Uintres
        Get
            Return m_uint
        End Get
    End Property
    Public ReadOnly Property Vdres As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Vdres
        Get
            Return m_Vdres
        End Get
    End Property
    ''' <summary>
    ''' kBeta and the public k_beta further down both read m_k_beta, so they always agree.
    ''' </summary>
    Public ReadOnly Property kBeta As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).kBeta
        Get
            Return m_k_beta
        End Get
    End Property
    Public ReadOnly Property BetaFactor As Double Implements IDefaultResult.BetaFactor
        Get
            Return BetaFak
        End Get
    End Property
    Public ReadOnly Property BetaRed As Double Implements IDefaultResult.BetaRed
        Get
            Return BETA_red
        End Get
    End Property

    Public ReadOnly Property IsInternColumn As Boolean Implements IDefaultResult.IsInternColumn
        Get
            Dim isIntern As Boolean
            Return isIntern
        End Get
    End Property
    Public ReadOnly Property IsReinforcementRequired As Boolean Implements IDefaultResult.IsReinforcementRequired
        Get
            Return IsReinforcementNessessary
        End Get
    End Property
    Private ReadOnly Property Kappa_1 As Double Implements IDefaultResult.Kappa
        Get
            Return kappa
        End Get
    End Property
    Public ReadOnly Property Nue As Double Implements IDefaultResult.Nue
        Get
            Return m_nue
        End Get
    End Property

    ''' <summary>
    ''' This reports the member VEd, not m_VEd_Input, which is the load that Vd_Minus_deltaVd
    ''' reduces.
    ''' </summary>
    Private ReadOnly Property VEd_1 As Double Implements IDefaultResult.VEd
        Get
            Return VEd
        End Get
    End Property

    Private ReadOnly Property VEdBetaFactor As Double Implements IDefaultResult.VEdBetaFactor
        Get
            Return m_VEd_BetaFak
        End Get
    End Property

    Private ReadOnly Property VRdCt As Double Implements IDefaultResult.VRdCt
        Get
            Return VRd_ct
        End Get
    End Property

    Private ReadOnly Property VRdCtAHDB As Double Implements IDefaultResult.VRdCtAHDB
        Get
            Return m_VRd_ct_a_HDB
        End Get
    End Property

    Public ReadOnly Property VRdMaxSOLRITO As Double Implements IDefaultResult.VRdMaxHDB
        Get
            Return m_VRd_max_HDB
        End Get
    End Property

    Public ReadOnly Property VRdSy As Double Implements IDefaultResult.VRdSy
        Get
            Return m_VRd_sy
        End Get
    End Property


    Private ReadOnly Property SteelShearHead_1 As ISSHProperties
        Get
            Return SteelShearHead
        End Get
    End Property

    Public ReadOnly Property dua As Double Implements IOpeningResult.dua
        Get
            Return m_dua
        End Get
    End Property

    Public ReadOnly Property dui As Double Implements IOpeningResult.dui
        Get
            Return m_dui
        End Get
    End Property


    ''' <summary>
    ''' MaxRho comes from the inherited max_roh. It is separate from m_max_roh_x and m_max_roh_y,
    ''' which the constructor sets to 2.0.
    ''' </summary>
    Public ReadOnly Property MaxRho As Double Implements IReinforcementRatioResult.MaxRho
        Get
            Return MyBase.max_roh
        End Get
    End Property

    ''' <summary>
    ''' The combined and per-direction moment ratios are three separate fields, and nothing here
    ''' derives one from the others.
    ''' </summary>
    Public ReadOnly Property MinRhoMoments As Double Implements IReinforcementRatioResult.MinRhoMoments
        Get
            Return m_min_roh_M
        End Get
    End Property
    Public ReadOnly Property MinRhoMomentsX As Double Implements IReinforcementRatioResult.MinRhoMomentsX
        Get
            Return m_min_roh_Mx
        End Get
    End Property
    Public ReadOnly Property MinRhoMomentsY As Double Implements IReinforcementRatioResult.MinRhoMomentsY
        Get
            Return m_min_roh_My
        End Get
    End Property

    Public ReadOnly Property Rho As Double Implements IReinforcementRatioResult.Rho
        Get
            Return m_roh
        End Get
    End Property
    Private ReadOnly Property AnchorDistanceZoneC As Double Implements IAnchorDistanceZoneC.AnchorDistanceZoneC
        Get
            ' The anchor distance is a multiple of m_dv. For example, m_zcf 0.5 with m_dv 300
            ' gives 150.
            Return m_zcf * m_dv
        End Get
    End Property

    ''' <summary>
    ''' m_IsVdsLEVdDiv2 starts False in the constructor and is reported only through this interface
    ''' member.
    ''' </summary>
    Private ReadOnly Property IsVdsLEVdDiv2 As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsVdsLEVdDiv2

        Get
            Return m_IsVdsLEVdDiv2
        End Get
    End Property

    ''' <summary>
    ''' SigmaSd reports the single m_SigmaSd, kept apart from the per-size values SigmaSd_10 to
    ''' SigmaSd_25.
    ''' </summary>
    Private ReadOnly Property SigmaSd As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).SigmaSd

        Get
            Return m_SigmaSd
        End Get
    End Property

    ''' <summary>
    ''' The interface array members from here to VRdc_y_1 return the same live arrays as the public
    ''' properties at the top of the class, so both routes see one state.
    ''' </summary>
    Private ReadOnly Property Kr_x_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Kr_x

        Get
            Return m_kr_x
        End Get
    End Property
    Private ReadOnly Property Kr_y_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).Kr_y

        Get
            Return m_kr_y
        End Get
    End Property
    Private ReadOnly Property MRd_x_1 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).MRd_x

        Get
            Return m_mRd_x
        End Get
    End Property
    Private ReadOnly Property MRd_y_1 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).MRd_y

        Get
            Return m_mRd_y
        End Get
    End Property
    Private ReadOnly Property PsiX_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PsiX

        Get
            Return m_Psi_x
        End Get
    End Property
    Private ReadOnly Property PsiY_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PsiY

        Get
            Return m_Psi_y
        End Get
    End Property

    Private ReadOnly Property MSd_x_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).MSd_x

        Get
            Return m_mSd_x
        End Get
    End Property
    Private ReadOnly Property MSd_y_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).MSd_y

        Get
            Return m_mSd_y
        End Get
    End Property
    Private ReadOnly Property VRd_c As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRd_c

        Get
            Return m_VRdc
        End Get
    End Property
    Private ReadOnly Property VRdc_x_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdc_x

        Get
            Return m_VRdc_x
        End Get
    End Property
    Private ReadOnly Property VRdc_y_1 As Double() Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdc_y

        Get
            Return m_VRdc_y
        End Get
    End Property

    Private ReadOnly Property kr_VRd_max As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).kr_VRd_max

        Get
            ' m_kr is indexed by eKr, and the constructor sizes it for indices 0 to 4 only.
            Return m_kr(eKr.max)
        End Get
    End Property
    Private ReadOnly Property kr_VRdc As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).kr_VRdc

        Get
            Return m_kr(eKr.c)
        End Get
    End Property
    Private ReadOnly Property kr_VRdc_out As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).kr_VRdc_out

        Get
            Return m_kr(eKr.out)
        End Get
    End Property
    ''' <summary>
    ''' m_dA is the key that IsDynamicDecisive and IsOnlySteelContributing use to pick among their
    ''' per-size flags.
    ''' </summary>
    Private ReadOnly Property dA As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).dA

        Get
            Return m_dA
        End Get
    End Property
    ''' <summary>
    ''' m_dA must equal one of the listed values exactly, because Select Case on a Double
    ''' compares for equality. Any other value, including one off by a rounding error, reports
    ''' False rather than falling back to a neighbouring entry.
    ''' </summary>
    Private ReadOnly Property IsDynamicDecisive As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsDynamicDecisive

        Get
            ' Each branch assigns to the property name, and VB returns that value when the getter
            ' ends.
            Select Case m_dA
                Case 10
                    IsDynamicDecisive = m_IsDynamicDecisive_10
                Case 12
                    IsDynamicDecisive = m_IsDynamicDecisive_12
                Case 14
                    IsDynamicDecisive = m_IsDynamicDecisive_14
                Case 16
                    IsDynamicDecisive = m_IsDynamicDecisive_16
                Case 18
                    IsDynamicDecisive = m_IsDynamicDecisive_18
                Case 20
                    IsDynamicDecisive = m_IsDynamicDecisive_20
                Case 24
                    IsDynamicDecisive = m_IsDynamicDecisive_24
                Case 25
                    IsDynamicDecisive = m_IsDynamicDecisive_25
                Case Else
                    IsDynamicDecisive = False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' This uses the same exact match on m_dA as IsDynamicDecisive. A value outside 10, 12, 14,
    ''' 16, 18, 20, 24 and 25 yields False.
    ''' </summary>
    Private ReadOnly Property IsOnlySteelContributing As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsOnlySteelContributing

        Get
            ' The eight sizes here match the per-size reqAs_ and SigmaSd_ properties further down.
            Select Case m_dA
                Case 10
                    IsOnlySteelContributing = m_IsOnlySteelContributing_10
                Case 12
                    IsOnlySteelContributing = m_IsOnlySteelContributing_12
                Case 14
                    IsOnlySteelContributing = m_IsOnlySteelContributing_14
                Case 16
                    IsOnlySteelContributing = m_IsOnlySteelContributing_16
                Case 18
                    IsOnlySteelContributing = m_IsOnlySteelContributing_18
                Case 20
                    IsOnlySteelContributing = m_IsOnlySteelContributing_20
                Case 24
                    IsOnlySteelContributing = m_IsOnlySteelContributing_24
                Case 25
                    IsOnlySteelContributing = m_IsOnlySteelContributing_25
                Case Else
                    IsOnlySteelContributing = False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsMinimumReinforcement As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsMinimumReinforcement
        Get
            Return m_IsMinimumReinforcement
        End Get

    End Property
    Private ReadOnly Property BetaDynRed As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).BetaDynRed

        Get
            ' This exposes the reciprocal of m_Beta_dynRed, so a stored 0.8 is reported as
            ' 1.25. A stored 0 gives Infinity.
            Return 1.0# / m_Beta_dynRed
        End Get
    End Property

    Private ReadOnly Property DynUaValue1 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DynUaValue1

        Get
            ' This is the signed ratio, without Math.Abs, unlike the DynUCrit values below. A
            ' negative m_VEddynMax therefore gives a negative value here.
            Return m_VEddynMax / m_VRd_ct_a_Dyn
        End Get
    End Property

    Private ReadOnly Property DynUaValue2 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DynUaValue2

        Get
            ' The result never drops below 0.5 and is capped at 0.9. For example,
            ' |m_VEddynMin| 200 with |m_VRd_ct_a_Dyn| 600 gives 0.5 + 0.45 × 200 / 600 = 0.65.
            ' The cap applies once the ratio reaches about 0.889. A zero m_VRd_ct_a_Dyn gives
            ' NaN or Infinity in Double arithmetic, and Math.Min then passes NaN through.
            Return Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_VEddynMin) / Math.Abs(m_VRd_ct_a_Dyn))
        End Get
    End Property

    Private ReadOnly Property DynUCritValue1 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DynUCritValue1

        Get
            ' The absolute values make the ratio independent of the sign convention of either
            ' load or resistance.
            Return Math.Abs(m_VEddynMax) / Math.Abs(m_VRdc(eUcrit.InnerZoneCAs))
        End Get
    End Property

    Private ReadOnly Property DynUCritValue2 As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DynUCritValue2

        Get
            ' This has the same 0.5 to 0.9 band as DynUaValue2, but it is measured against the
            ' inner zone entry of m_VRdc (index eUcrit.InnerZoneCAs) rather than against
            ' m_VRd_ct_a_Dyn.
            Return Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_VEddynMin) / Math.Abs(m_VRdc(eUcrit.InnerZoneCAs)))
        End Get
    End Property

    Private ReadOnly Property maxVEddynBetaDynFactor As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).maxVEddynBetaDynFactor

        Get
            ' The constructor gives keDyn no value, so it must be set before this is read.
            ' With m_ke_dyn at 0 the Double division returns Infinity or NaN.
            Return m_VEddynMax / m_ke_dyn
        End Get
    End Property

    Private ReadOnly Property VRdsydyn As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).VRdsydyn

        Get
            ' At the constructor defaults (m_HDBfsd 434.7826…, m_GAMMA_S 1.15), 1000 / 434.78
            ' × 70 / 1.15 comes to 140, so the result is 140 × m_VRd_sy. Changing fsd through
            ' the public setter does not move this, since only m_fsd is written there. A zero
            ' m_HDBfsd or m_GAMMA_S gives Infinity or NaN, not an exception.
            Return m_VRd_sy * 1000.0 / m_HDBfsd * (70 / m_GAMMA_S)
        End Get
    End Property

    Private ReadOnly Property IsDynamicsCalculated As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsDynamicsCalculated

        Get
            ' Results are treated as present only when m_VEddynMax exceeds 0.1. Zero, negative
            ' or tiny maxima all count as "no dynamic check".
            Return m_VEddynMax > 0.1
        End Get
    End Property

    ''' <summary>
    ''' The x and y l_bar values are stored with ready-made formula texts, unlike VRdc_max_Formula
    ''' and VRds_Formula, which build their text on each read.
    ''' </summary>
    Public ReadOnly Property l_bar_x As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_x
        Get
            Return m_l_bar_x
        End Get
    End Property

    Public ReadOnly Property l_bar_x_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_x_Formula
        Get
            Return m_l_bar_x_Formula
        End Get
    End Property

    Public ReadOnly Property l_bar_y As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_y
        Get
            Return m_l_bar_y
        End Get
    End Property

    Public ReadOnly Property l_bar_y_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_y_Formula
        Get
            Return m_l_bar_y_Formula
        End Get
    End Property

    ''' <summary>
    ''' The slab-length variants are a second x and y pair with their own formula texts. These
    ''' private getters reach callers only through the interface.
    ''' </summary>
    Private ReadOnly Property l_bar_x_Slablength As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_x_Slablength

        Get
            Return m_l_bar_x_Slablength
        End Get
    End Property

    Private ReadOnly Property l_bar_y_Slablength As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_y_Slablength

        Get
            Return m_l_bar_y_Slablength
        End Get
    End Property

    Public ReadOnly Property l_bar_x_Slablength_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_x_Slablength_Formula
        Get
            Return m_l_bar_x_Slablength_Formula
        End Get
    End Property

    Public ReadOnly Property l_bar_y_Slablength_Formula As String Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).l_bar_y_Slablength_Formula
        Get
            Return m_l_bar_y_Slablength_Formula
        End Get
    End Property


    ''' <summary>
    ''' The base constructor runs first, then this class sets its own defaults. Every array this
    ''' class exposes is allocated here, so the array getters return five zeros rather than Nothing
    ''' until the slots are written.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        ' New Double(4) {} creates five elements, indices 0 to 4, in VB. Enum values used as
        ' indices into these arrays (eKr, eUcrit and the step index 1 read in
        ' VRdc_max_Formula) must stay within that range.
        m_kr = New Double(4) {}
        m_kr_x = New Double(4) {}
        m_kr_y = New Double(4) {}
        m_mSd_x = New Double(4) {}
        m_mSd_y = New Double(4) {}
        m_Es = 205000.0#
        ' m_HDBfsd and m_fsd start equal. Only m_fsd has a public setter, so FsdSolrito and
        ' VRdsydyn keep this value unless changed elsewhere.
        m_HDBfsd = 434.7826086956522
        m_fsd = 434.7826086956522
        m_max_roh_x = 2.0
        m_max_roh_y = 2.0
        m_Psi_x = New Double(4) {}
        m_Psi_y = New Double(4) {}
        m_VRdc_x = New Double(4) {}
        m_VRdc_y = New Double(4) {}
        m_VRdc = New Double(4) {}
        ' While this is False, Dv returns m_dv alone.
        m_WithSteelShearHead = False
        m_IsSharedCriticalSectionAllowed = False
        Me.m_ShowMessage = True
        m_IsReinforcementToEnsureTheDeformationCapacity = True
        m_IsArt03 = False
        m_PerimeterID = "ucrit"
        m_allowRefreshPerimeterUa = False
        m_ductilityClass = ""
        m_reinforcementInclination = 0
        ' A factor of 1.0 is at or above 0.98, so both formula texts start without a reduction
        ' factor.
        m_cv_Factor = 1.0
        m_IsFirstCalculationVariant = False
        ' With this True, both Vd_Minus properties return m_VEd for single foundations from the
        ' start.
        m_IsSigma0Auto = True
        m_IsReinforcementInsteadSecuring = False
        m_IsVdsLEVdDiv2 = False
        ' -1 together with m_IsPreFactorManually = False marks "no manual prefactor". Code
        ' reading PreFactorManually should check the flag first.
        m_PreFactorManually = -1
        m_IsPreFactorManually = False
        ' The manual scale factor starts at 1 with its flag off. The public properties further
        ' down store new values without validation.
        _IsScaleFactorManually = False
        _ScaleFactorManually = 1
        m_LimitZoneC1_0d = False
        ' VB "/" is floating-point division, so this stores 0.5, not 0.
        m_ucrit_fac = 1 / 2
        m_GAMMA_S = 1.15
    End Sub
    ''' <summary>
    ''' LimitZoneC1_0d and the other simple properties below store the value as given, with no range
    ''' check and no recalculation.
    ''' </summary>
    Public Property LimitZoneC1_0d As Boolean
        Get
            Return m_LimitZoneC1_0d
        End Get
        Set(value As Boolean)
            m_LimitZoneC1_0d = value
        End Set
    End Property
    Public Property IsScaleFactorManually As Boolean
        Get
            Return _IsScaleFactorManually
        End Get
        Set(value As Boolean)
            _IsScaleFactorManually = value
        End Set
    End Property
    Public Property ScaleFactorManually As Double
        Get
            Return _ScaleFactorManually
        End Get
        Set(value As Double)
            _ScaleFactorManually = value
        End Set
    End Property
    Public Property IsPreFactorManually As Boolean
        Get
            Return m_IsPreFactorManually
        End Get
        Set(value As Boolean)
            m_IsPreFactorManually = value
        End Set
    End Property
    ''' <summary>
    ''' PreFactorManually can be set without setting IsPreFactorManually. The getter returns the
    ''' stored value whatever the flag says.
    ''' </summary>
    Public Property PreFactorManually As Double
        Get
            Return m_PreFactorManually
        End Get
        Set(value As Double)
            m_PreFactorManually = value
        End Set
    End Property

    ''' <summary>
    ''' The comparison only skips writing an equal value. The field ends up the same either way, and
    ''' this setter triggers nothing else.
    ''' </summary>
    Public Property IsReinforcementInsteadSecuring As Boolean

        Get
            Return m_IsReinforcementInsteadSecuring
        End Get
        Set(value As Boolean)
            If value <> m_IsReinforcementInsteadSecuring Then
                m_IsReinforcementInsteadSecuring = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The private IsAsres_necessary_1 reports this same field to interface callers.
    ''' </summary>
    Public Property IsAsres_necessary As Boolean

        Get
            Return m_IsAsres_necessary
        End Get
        Set(value As Boolean)
            m_IsAsres_necessary = value
        End Set
    End Property
    ''' <summary>
    ''' Dintx, Dinty, Sintx and Sinty are plain stores, and the constructor gives them no defaults.
    ''' </summary>
    Public Property Dintx As Double
        Get
            Return m_dintx
        End Get
        Set(value As Double)
            m_dintx = value
        End Set
    End Property
    Public Property Dinty As Double
        Get
            Return m_dinty
        End Get
        Set(value As Double)
            m_dinty = value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any string, including Nothing, with no check.
    ''' </summary>
    Public Property DuctilityClass As String
        Get
            Return m_ductilityClass
        End Get
        Set(value As String)
            m_ductilityClass = value
        End Set
    End Property
    ''' <summary>
    ''' This starts at 0 from the constructor. Because it is stored as an Integer, it cannot hold a
    ''' fractional inclination.
    ''' </summary>
    Public Property ReinforcementInclination As Integer
        Get
            Return m_reinforcementInclination
        End Get
        Set(value As Integer)
            m_reinforcementInclination = value
        End Set
    End Property
    Public Property Sintx As Double
        Get
            Return m_sintx
        End Get
        Set(value As Double)
            m_sintx = value
        End Set
    End Property
    Public Property Sinty As Double
        Get
            Return m_sinty
        End Get
        Set(value As Double)
            m_sinty = value
        End Set
    End Property

    ''' <summary>
    ''' This reads the same m_k_beta as kBeta.
    ''' </summary>
    Public ReadOnly Property k_beta As Double
        Get
            Return m_k_beta
        End Get
    End Property

    ''' <summary>
    ''' There is one required value for each of the sizes 10, 12, 14, 16, 18, 20, 24 and 25, the
    ''' same set that the m_dA selections recognise.
    ''' </summary>
    Public ReadOnly Property reqAs_10 As Double
        Get
            Return m_reqAs_10
        End Get
    End Property
    Public ReadOnly Property reqAs_12 As Double
        Get
            Return m_reqAs_12
        End Get
    End Property

    Public ReadOnly Property reqAs_14 As Double
        Get
            Return m_reqAs_14
        End Get
    End Property

    Public ReadOnly Property reqAs_16 As Double
        Get
            Return m_reqAs_16
        End Get
    End Property
    Public ReadOnly Property reqAs_18 As Double
        Get
            Return m_reqAs_18
        End Get
    End Property

    Public ReadOnly Property reqAs_20 As Double
        Get
            Return m_reqAs_20
        End Get
    End Property

    Public ReadOnly Property reqAs_24 As Double
        Get
            Return m_reqAs_24
        End Get
    End Property

    Public ReadOnly Property reqAs_25 As Double
        Get
            Return m_reqAs_25
        End Get
    End Property

    ''' <summary>
    ''' The per-size values cover the same eight sizes as reqAs_, and the scalar SigmaSd is reported
    ''' separately.
    ''' </summary>
    Public ReadOnly Property SigmaSd_10 As Double
        Get
            Return m_SigmaSd_10
        End Get
    End Property
    Public ReadOnly Property SigmaSd_12 As Double
        Get
            Return m_SigmaSd_12
        End Get
    End Property

    Public ReadOnly Property SigmaSd_14 As Double
        Get
            Return m_SigmaSd_14
        End Get
    End Property

    Public ReadOnly Property SigmaSd_16 As Double
        Get
            Return m_SigmaSd_16
        End Get
    End Property
    Public ReadOnly Property SigmaSd_18 As Double
        Get
            Return m_SigmaSd_18
        End Get
    End Property

    Public ReadOnly Property SigmaSd_20 As Double
        Get
            Return m_SigmaSd_20
        End Get
    End Property

    Public ReadOnly Property SigmaSd_24 As Double
        Get
            Return m_SigmaSd_24
        End Get
    End Property

    Public ReadOnly Property SigmaSd_25 As Double
        Get
            Return m_SigmaSd_25
        End Get
    End Property

    Public Property VEddynMin As Double
        Get
            Return m_VEddynMin
        End Get
        Set(value As Double)
            ' The _Input copy keeps the entered value, because the working m_VEddynMin may be
            ' changed later during calculation.
            m_VEddynMin = value
            m_VEddynMin_Input = value
        End Set
    End Property
    Public Property VEddynMax As Double
        Get
            Return m_VEddynMax
        End Get
        Set(value As Double)
            ' As with VEddynMin, the entered value is kept apart from the working value.
            m_VEddynMax = value
            m_VEddynMax_Input = value
        End Set
    End Property

    ''' <summary>
    ''' keDyn is stored without a zero check, and maxVEddynBetaDynFactor divides by it.
    ''' </summary>
    Public Property keDyn As Double
        Get
            Return m_ke_dyn
        End Get
        Set(value As Double)
            m_ke_dyn = value
        End Set
    End Property
    ''' <summary>
    ''' BasisDyn is stored and returned without checks.
    ''' </summary>
    Public Property BasisDyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
        Get
            Return m_Basis_dyn
        End Get
        Set(value As SOLRITO.Contracts.EnumDictionary.QdynBasis)
            m_Basis_dyn = value
        End Set
    End Property
    ''' <summary>
    ''' erf_ls_dyn reports m_lsDyn and erf_ua_dyn reports m_erf_ua_Dyn. Both are read-only here.
    ''' </summary>
    Public ReadOnly Property erf_ls_dyn As Double
        Get
            Return m_lsDyn
        End Get
    End Property
    Public ReadOnly Property erf_ua_dyn As Double
        Get
            Return m_erf_ua_Dyn
        End Get
    End Property
    ''' <summary>
    ''' IsFirstCalculationVariant starts False from the constructor, and the setter stores any value
    ''' as given.
    ''' </summary>
    Public Property IsFirstCalculationVariant As Boolean
        Get
            Return m_IsFirstCalculationVariant
        End Get
        Set(value As Boolean)
            m_IsFirstCalculationVariant = value
        End Set
    End Property
    Public Property fsd As Double
        Get
            Return m_fsd
        End Get
        Set(value As Double)
            ' This changes only m_fsd. m_HDBfsd, which FsdSolrito and VRdsydyn read, keeps
            ' its own value.
            m_fsd = value
        End Set
    End Property
End Class
