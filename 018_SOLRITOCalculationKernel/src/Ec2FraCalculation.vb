' Performs a punching-shear design for one column-slab connection and returns its results through
' the result interfaces, handing itself back as both inner and outer perimeter result. Calculation
' drives the run: it rejects reinforcement ratios outside the moment-based minimum and the
' maximum, derives depth, kappa and concrete resistances, and lets Get_VRdct and Get_u0_Value fix
' the critical and loaded-area perimeters. It then checks the load against the maximum resistance,
' and only after that sizes studs, rail count and positions, type names and, for prefabricated
' slabs, the bond proof. The geometry case in m_Fall selects the formula branch in most methods,
' and several steps change shared state (m_Fall, ST.rx, ST.ry, the case saved in InRS, m_dui) and
' put it back before they return. Failures are reported through m_ErrorCode, IsOk and requests
' raised with OnRequesting, most of which are skipped while m_IsDataWritingBack is set.
<Serializable>
Partial Public Class Ec2FraCalculation
   Inherits DesignCodeMethodBase
   Implements SOLRITO.Contracts.Calculation.IEC2Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
   Implements SOLRITO.Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
   Implements SOLRITO.Contracts.Calculation.Perimeter.IOuterPerimeterResultEC2(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)

   ''' <summary>
   ''' Runs once per type before first use, so every calculation treats a minimum-moment ratio above
   ''' the input ratio as an error until RohGreaterEqualMinRohIsError is set to False; the flag is
   ''' shared by all instances.
   ''' </summary>
   Shared Sub New()
      m_RohGreaterEqualMinRohIsError = True
   End Sub

   Public ReadOnly Property LoadIncreaseResults As SOLRITO.Contracts.Calculation.IEC2LoadIncreaseResults Implements SOLRITO.Contracts.Calculation.IEC2Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).LoadIncreaseResults
      Get
         ' No load-increase results are produced by this class, so consumers of the interface
         ' receive Nothing and must check for it.
         Return Nothing
      End Get
   End Property

   Public ReadOnly Property InnerPerimeter As Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType) Implements SOLRITO.Contracts.Calculation.IEC2Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).InnerPerimeter
      Get
         ' The same object implements the inner and the outer perimeter interfaces, so both views
         ' read the fields of the last Calculation run, not copies of them.
         Return Me
      End Get
   End Property

   Public ReadOnly Property OuterPerimeter As Contracts.Calculation.Perimeter.IOuterPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType) Implements SOLRITO.Contracts.Calculation.IEC2Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).OuterPerimeter
      Get
         Return Me
      End Get
   End Property

   Public ReadOnly Property PerimeterType As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.Perimeter.IPerimeterResultBase(Of Contracts.EnumDictionary.PerimeterType, Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType), Contracts.Calculation.Perimeter.IOuterPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType)).PerimeterType
      Get
         Return m_PerimeterType
      End Get
   End Property

   ''' <summary>
   ''' Members declared Private with Implements can only be reached through the interface; they
   ''' expose fields written by Get_VRdct and Calculation.
   ''' </summary>
   Private ReadOnly Property UCrit As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultBase.UCrit
      Get
         Return m_ucrit
      End Get
   End Property

   Private ReadOnly Property VEdM As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultBase.VEdM
      Get
         Return m_vEdcrit_m
      End Get
   End Property

   Private ReadOnly Property VRdCtM As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultBase.VRdCtM
      Get
         ' m_vRd_ct_m_crit was multiplied by m_dm_crit in Calculation, so dividing by it recovers
         ' the bracketed stress term, which is then scaled by 1000; for example 120 with m_dm_crit
         ' 200 gives 600. Read before Calculation sets m_dm_crit, the Double division yields NaN
         ' or infinity rather than an exception.
         Return m_vRd_ct_m_crit / m_dm_crit * 1000
      End Get
   End Property

   Private ReadOnly Property VRdMaxM As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultBase.VRdMaxM
      Get
         Return m_vRd_max_m
      End Get
   End Property

   Private ReadOnly Property PerimeterType1 As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType).PerimeterType
      Get
         Return m_InnerPerimeterType
      End Get
   End Property

   Public ReadOnly Property U0 As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType).U0
      Get
         Return m_u0
      End Get
   End Property

   Private ReadOnly Property LsAvailable As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.LsAvailable
      Get
         Return m_lsExisting
      End Get
   End Property

   Private ReadOnly Property LsReq As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.LsReq
      Get
         Return erf_ls_HDB
      End Get
   End Property

   Private ReadOnly Property UReq As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.UReq
      Get
         Return m_erf_ua_HDB
      End Get
   End Property

   Private ReadOnly Property UAvailable As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.UAvailable
      Get
         Return m_vorh_ua
      End Get
   End Property

   Private ReadOnly Property VEdM1 As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.VEdM
      Get
         ' Outer-perimeter load per length: m_VEd, which Get_VRdct may already have reduced by the
         ' m_Acrit share, times m_BETA_red from Get_VRd_ct_a, over the available perimeter
         ' m_vorh_ua; for example 500000 × 1.1 / 5000 = 110.
         Return m_VEd * m_BETA_red / m_vorh_ua
      End Get
   End Property

   Private ReadOnly Property VRdCtM1 As Double Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultBase.VRdCtM
      Get
         Return m_vRd_ct_m / dm * 1000
      End Get
   End Property

   Private ReadOnly Property PerimeterType2 As Contracts.EnumDictionary.PerimeterType Implements Contracts.Calculation.Perimeter.IOuterPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType).PerimeterType
      Get
         Return m_OuterPerimeterType
      End Get
   End Property

   Public ReadOnly Property BetaRed As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).BetaRed
      Get
         Return m_BETA_red
      End Get
   End Property

   Public ReadOnly Property IsInternColumn As Boolean Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).IsInternColumn
      Get
         Return m_CalAsInternColumn
      End Get
   End Property

   Public ReadOnly Property IsReinforcementRequired As Boolean Implements Contracts.Calculation.IDefaultResult.IsReinforcementRequired
      Get
         Return m_Is_As_necessary
      End Get
   End Property

   Public ReadOnly Property Kappa As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).Kappa
      Get
         Return m_kappa
      End Get
   End Property

   Private ReadOnly Property VEd1 As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VEd
      Get
         Return m_VEd
      End Get
   End Property

   Public ReadOnly Property VEdBetaFactor As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VEdBetaFactor
      Get
         Return m_VEd_BetaFak
      End Get
   End Property

   Private ReadOnly Property VRdCt1 As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VRdCt
      Get
         Return VRd_ct
      End Get
   End Property

   Public ReadOnly Property VRdCtAHDB As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VRdCtAHDB
      Get
         Return VRd_ct_a_HDB
      End Get
   End Property

   Public ReadOnly Property VRdMaxHDB As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VRdMaxHDB
      Get
         Return m_VRd_max_HDB
      End Get
   End Property

   Public ReadOnly Property Nue As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).Nue
      Get
         Return m_nue
      End Get
   End Property

   Private ReadOnly Property VRdSy As Double Implements Contracts.Calculation.IDefaultResult.VRdSy
      Get
         Return m_VRd_sy
      End Get
   End Property

   Private ReadOnly Property BetaFactor As Double Implements Contracts.Calculation.IDefaultResult.BetaFactor
      Get
         Return m_BETAfak
      End Get
   End Property

   Public ReadOnly Property IsLEFVisible As Boolean Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).IsLEFVisible
      Get
         ' True unless the factor source is LEF_Input.
         Return beta_From <> EnumDictionary.eLEF_InputCalculation.LEF_Input
      End Get
   End Property

   Public ReadOnly Property VRdC11 As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VRdC11
      Get
         Return m_VRdc_1_1
      End Get
   End Property

   Public ReadOnly Property VEdBetaFactorA0 As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VEdBetaFactorA0
      Get
         Return m_VEd_BetaFak_A0
      End Get
   End Property

   Public ReadOnly Property VEd_BetaFak_VRdsy As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VEd_BetaFak_VRdsy
      Get
         Return m_VEd_BetaFak_VRdsy
      End Get
   End Property

   Public ReadOnly Property VRdMaxPreFactor As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).VRdMaxPreFactor
      Get
         Return m_VRdMaxPreFactor
      End Get
   End Property

   Public ReadOnly Property A0 As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).A0
      Get
         Return m_A0
      End Get
   End Property

   Public ReadOnly Property ACrit As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultBase.ACrit
      Get
         Return m_Acrit
      End Get
   End Property

   Public ReadOnly Property ls_ACrit As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType).ls_ACrit
      Get
         Return m_ls_Acrit
      End Get
   End Property

   Public ReadOnly Property ucrit_ls_ACrit As Double Implements Contracts.Calculation.Perimeter.IInnerPerimeterResultEC2(Of Contracts.EnumDictionary.PerimeterType).ucrit_ls_ACrit
      Get
         Return m_ucrit_ls_Acrit
      End Get
   End Property

   Public ReadOnly Property MinRhoMoments As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).MinRhoMoments
      Get
         Return m_min_roh_M
      End Get
   End Property

   Public ReadOnly Property MinRhoMomentsX As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).MinRhoMomentsX
      Get
         Return m_min_roh_Mx
      End Get
   End Property

   Public ReadOnly Property MinRhoMomentsY As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).MinRhoMomentsY
      Get
         Return m_min_roh_My
      End Get
   End Property

   Public ReadOnly Property Rho As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).Rho
      Get
         Return m_roh
      End Get
   End Property

   Public ReadOnly Property MaxRho As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).MaxRho
      Get
         Return max_roh
      End Get
   End Property

   Public ReadOnly Property dui As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).dui
      Get
         Return m_dui
      End Get
   End Property

   Public ReadOnly Property dua As Double Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).dua
      Get
         Return m_dua
      End Get
   End Property

   Public ReadOnly Property BoundProofIsSuccess As Boolean Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).BoundProofIsSuccess
      Get
         Return m_BoundProofIsSuccess
      End Get
   End Property

   Public ReadOnly Property BoundProofList As IList(Of Contracts.IBondProofValues) Implements Contracts.Calculation.IEC2Result(Of Contracts.EnumDictionary.PerimeterType).BoundProofList
      Get
         Return m_BondProofValuesList
      End Get
   End Property

   ''' <summary>
   ''' Shared state: setting RohGreaterEqualMinRohIsError changes the minimum-ratio check for every
   ''' instance at once.
   ''' </summary>
   Private Shared m_RohGreaterEqualMinRohIsError As Boolean
   Protected m_A0 As Double
   Protected m_u0 As Double
   ''' <summary>
   ''' Opening deduction from the loaded-area perimeter, rebuilt by Get_du0_holes on every call and
   ''' subtracted by Get_u0_Value.
   ''' </summary>
   Protected m_du0 As Double
   ''' <summary>
   ''' Slab depth less m_hA_PenetrationDepth, set at the start of Calculation; nearly every
   ''' resistance, perimeter distance and stud spacing below is scaled by it.
   ''' </summary>
   Protected m_dm_crit As Double
   Protected m_alpha_ct As Double
   Protected m_fctk_005 As Double
   Protected m_lx As Double
   Protected m_ly As Double
   Protected m_hA_PenetrationDepth As Double
   Protected m_ShowMessage As Boolean
   ''' <summary>
   ''' Area from GetAcrit at the smaller of m_ls_Acrit and m_dm_crit; Get_VRdct subtracts it times
   ''' m_SIGMA_0 from the load used for stud sizing.
   ''' </summary>
   Protected m_Acrit_VRd_sy As Double
   ''' <summary>
   ''' Distance found by the search in Get_VRdc_acrit; Calculation sets it to 0 for slabs that are
   ''' not bottom plates.
   ''' </summary>
   Protected m_ls_Acrit As Double
   Protected m_ucrit_ls_Acrit As Double
   Protected m_vRd_ct_m_a As Double
   Protected m_VRdc_1_1 As Double
   Protected m_VRdMaxPreFactor As Double
   Protected m_VEd_BetaFak_A0 As Double
   Protected m_VEd_BetaFak_VRdsy As Double
   ''' <summary>
   ''' Load used by the bond proof: VEd times the beta factor, raised to at least 1.1 × VEd for edge
   ''' and corner cases in BondProofCalculation.
   ''' </summary>
   Protected m_VEd_BetaFak_BondProof As Double
   Protected m_BondProof As Project.BondProof
   ''' <summary>
   ''' Created once in the constructor and only cleared afterwards, so BoundProofList hands out the
   ''' same instance, whose content changes with every Calculation and every bond-proof pass.
   ''' </summary>
   Protected m_BondProofValuesList As List(Of Contracts.IBondProofValues)
   Protected m_BoundProofIsSuccess As Boolean

   Public Shared Property RohGreaterEqualMinRohIsError As Boolean
      Get
         Return m_RohGreaterEqualMinRohIsError
      End Get
      Set(value As Boolean)
         m_RohGreaterEqualMinRohIsError = value
      End Set
   End Property

   ''' <summary>
   ''' Initializes a new instance of the <see cref="Ec2FraCalculation" /> class.
   ''' </summary>
   ''' <param name="serviceContainer">The service container.</param>
   ''' <param name="calculationKernelService">The calculation kernel service.</param>
   Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
      MyBase.New(serviceContainer, calculationKernelService)
      ' Default spans feed Get_VRdc_acrit: 0.23 × Min(6000, 4000) = 920, which bounds k there.
      m_lx = 6000
      m_ly = 4000
      m_BondProof = Nothing
      m_BondProofValuesList = New List(Of Contracts.IBondProofValues)
      m_alpha_ct = 0.85
      m_ShowMessage = True
      ' SurfaceRoughness selects the c, mue and nue values of ValueFactoty used throughout the
      ' bond proof.
      SurfaceRoughness = Pririra.Contracts.ESurfaceRoughness.Smooth
      m_ucrit_fac = 2
      m_n1 = 1
      m_Alfa = 0.85
      m_GAMMA_C = 1.5
      m_fyk = 500
      m_GAMMA_S = 1.15
      m_Accept_Secoundary = False
      ' With m_Small_Interval True, two-part elements space the fourth and later studs at 0.5 ×
      ' m_dm_crit instead of 0.75, and Calculation recounts m_nStud for that spacing.
      m_Small_Interval = True
      WithImputRoh_a = False
   End Sub

   Public Property SurfaceRoughness As Pririra.Contracts.ESurfaceRoughness

   Public Property BondProof As Project.BondProof
      Get
         Return m_BondProof
      End Get
      Set(value As Project.BondProof)
         m_BondProof = value
      End Set
   End Property

   Public Property hA_PenetrationDepth As Double
      Get
         Return m_hA_PenetrationDepth
      End Get
      Set(value As Double)
         m_hA_PenetrationDepth = value
      End Set
   End Property

   Public Property lx As Double
      Get
         Return m_lx
      End Get
      Set(value As Double)
         m_lx = value
      End Set
   End Property

   Public Property ly As Double
      Get
         Return m_ly
      End Get
      Set(value As Double)
         m_ly = value
      End Set
   End Property

   ''' <summary>
   ''' Sums the perimeter lost to openings into m_du0. Because the values written to ST.rx and ST.ry
   ''' are derived from m_u0, callers in the edge and corner cases must store the gross perimeter in
   ''' m_u0 first; cases 1 and 5 write no values and are called before m_u0 is set.
   ''' </summary>
   Protected Overridable Sub Get_du0_holes()
      m_du0 = 0
      ' With no openings the deduction stays 0 and ST is not touched.
      If Öffnungen.Count > 0 Then
         Dim bkrx As Double = ST.rx
         Dim bkry As Double = ST.ry
         ' Example for case 2 with m_u0 = 900, m_A = 300 and m_B = 200: ((900 − 300) / 2 − 200) /
         ' 10 = 10 is written to ST.ry.
         Select Case m_Fall
            Case 2
               ST.ry = ((m_u0 - m_A) / 2 - m_B) / 10
            Case 3
               ST.rx = ((m_u0 - m_B) / 2 - m_A) / 10
            Case 4
               ST.rx = (m_u0 * m_A / (m_A + m_B) - m_A) / 10
               ST.ry = (m_u0 * m_B / (m_A + m_B) - m_B) / 10
            Case 6
               ST.rx = 0
               ST.ry = ((m_u0 - Math.PI * m_A / 2) / 2 - m_A / 2) / 10
            Case 7
               ST.rx = ((m_u0 - Math.PI * m_A / 4) / 2 - m_A / 2) / 10
               ST.ry = ST.rx
            Case 8
               ST.rx = (m_u0 / 2 - m_A) / 10
               ST.ry = ST.rx
            Case 9
               ST.rx = 0
               ST.ry = ((m_u0 - m_A) / 2 - m_B) / 10
         End Select
         ' The call sits between the override and the restore, so it runs with the adjusted ST.rx
         ' and ST.ry; the saved values are put back right after, whatever case applied.
         CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_delta_u0(0, True)
         ST.rx = bkrx
         ST.ry = bkry
         ' The collection is one-based; each opening's dui is scaled by 10 before summing, so
         ' openings with 3 and 4.5 give m_du0 = 75.
         For i As Integer = 1 To Öffnungen.Count
            m_du0 += Öffnungen.Item(i).dui * 10
         Next
      End If
   End Sub

   ''' <summary>
   ''' Loaded-area perimeter m_u0 net of openings. The inner branch is taken when Get_VRdct left
   ''' m_InnerPerimeterType equal to m_PerimeterType, so Calculation must run Get_VRdct first. Edge
   ''' and corner cases take the smaller of two expressions, for example case 2 with m_A = 300, m_B
   ''' = 200 and m_dm_crit = 250 gives Min(1050, 700) = 700.
   ''' </summary>
   Protected Overridable Sub Get_u0_Value()
      m_u0 = 0
      If m_PerimeterType = m_InnerPerimeterType Then
         Select Case m_Fall
            Case 1
               Get_du0_holes()
               m_u0 = 2 * (m_a1 + m_b1) - m_du0
            Case 2
               m_u0 = Math.Min(m_A + 3 * m_dm_crit, m_A + 2 * m_B)
               Get_du0_holes()
               m_u0 -= m_du0
            Case 3
               m_u0 = Math.Min(b + 3 * m_dm_crit, b + 2 * m_A)
               Get_du0_holes()
               m_u0 -= m_du0
            Case 4
               m_u0 = Math.Min(3 * m_dm_crit, m_A + m_B)
               Get_du0_holes()
               m_u0 -= m_du0
            Case 5
               Get_du0_holes()
               m_u0 = Math.PI * m_A - m_du0
            Case 6
               ' a1 is the side of a square with the same area as a circle of diameter m_A; for
               ' m_A = 400 that is Sqrt(125663.7) ≈ 354.5, and a1 + 2 * a1 is simply 3 × a1.
               Dim a1 As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
               m_u0 = Math.Min((1 + Math.PI / 2) * m_A, Math.Min(a1 + 3 * m_dm_crit, a1 + 2 * a1))
               Get_du0_holes()
               m_u0 -= m_du0
            Case 7
               Dim a1 As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
               m_u0 = Math.Min((1 + Math.PI / 4) * m_A, Math.Min(3 * m_dm_crit, a1 + a1))
               Get_du0_holes()
               m_u0 -= m_du0
            Case 8
               m_u0 = Math.Min(3 * m_dm_crit, 2 * m_A)
               Get_du0_holes()
               m_u0 -= m_du0
            Case 9
               m_u0 = Math.Min(m_A + 3 * m_dm_crit, m_A + 2 * m_B)
               Get_du0_holes()
               m_u0 -= m_du0
         End Select

      Else
         ' When the perimeter types differ, cases 2, 3 and 6 use the interior formula between
         ' Save_Fall and Restore_Fall; cases 1, 5, 8 and 9 match no branch here and leave m_u0 at
         ' 0.
         Select Case m_Fall
            Case 2, 3
               InRS.Save_Fall("fall1")
               Get_du0_holes()
               m_u0 = 2 * (m_a1 + m_b1) - m_du0
               InRS.Restore_Fall()
            Case 4
               ' Corner cases choose u0 by comparing several candidate critical perimeters in
               ' their own helpers.
               Get_u0_Value_Case4()
            Case 6
               InRS.Save_Fall("fall5")
               Get_du0_holes()
               m_u0 = Math.PI * m_A - m_du0
               InRS.Restore_Fall()
            Case 7
               Get_u0_Value_Case7()
         End Select
      End If
   End Sub

   ''' <summary>
   ''' Corner rectangle: compares the critical perimeter at lu = m_ucrit_fac × m_dm_crit for the
   ''' interior, corner and both edge layouts, each less the opening loss m_dui, and keeps the m_u0
   ''' that belongs to the shortest. Example with m_A = m_B = 300, m_c = m_E = 100, lu = 400 and no
   ''' openings: interior 1200 + 800π ≈ 3713, corner 800 + 200π ≈ 1428, so the corner u0 Min(600,
   ''' 600) = 600 is taken unless an edge layout is shorter.
   ''' </summary>
   Private Sub Get_u0_Value_Case4()
      Dim lu As Double = m_ucrit_fac * m_dm_crit
      InRS.Save_Fall("fall1")
      Get_du_holes(lu, True)
      Dim lDiff As Double = 2 * (m_A + m_B) + 2 * lu * Math.PI - m_dui
      m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.CircleSpiral3x

      ' The interior opening loss and u0 are kept so that a candidate that is not shorter can fall
      ' back to them.
      Dim duiSaved As Double = m_dui
      Get_du0_holes()
      m_u0 = 2 * (m_a1 + m_b1) - m_du0
      Dim u0 As Double = m_u0

      ' Restore_Fall brings the corner geometry back before the corner candidate's own hole loss
      ' is computed.
      InRS.Restore_Fall()
      Get_du_holes(lu, True)
      Dim l As Double = m_A + m_B + m_c + m_E + lu * Math.PI / 2 - m_dui
      ' A shorter candidate replaces lDiff and u0; otherwise m_dui and m_u0 are reset, so each
      ' later comparison starts from the interior loss and the u0 chosen so far.
      If l < lDiff Then
         lDiff = l

         'Possible prefabricated perimeter
         '--------------------------------
         m_u0 = Math.Min(3 * m_dm_crit, m_A + m_B)
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If

      ' First edge layout: m_A + 2(m_B + m_E) plus a half circle of radius lu.
      InRS.Save_Fall("fall2")
      Get_du_holes(lu, True)
      l = m_A + 2 * (m_B + m_E) + lu * Math.PI - m_dui
      If l < lDiff Then

         lDiff = l
         m_u0 = Math.Min(m_A + 3 * m_dm_crit, m_A + 2 * m_B)
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If
      InRS.Restore_Fall()

      ' Second edge layout: m_B + 2(m_A + m_c) plus a half circle of radius lu.
      InRS.Save_Fall("fall3")
      Get_du_holes(lu, True)
      l = m_B + 2 * (m_A + m_c) + lu * Math.PI - m_dui
      If l < lDiff Then

         lDiff = l
         m_u0 = Math.Min(b + 3 * m_dm_crit, b + 2 * m_A)
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If
      InRS.Restore_Fall()
   End Sub

   ''' <summary>
   ''' Circular corner column: the same shortest-candidate choice as Get_u0_Value_Case4, comparing
   ''' the full circle (m_A + 2lu)π, a quarter circle plus m_A + m_c + m_E, and two half-circle edge
   ''' layouts. Example m_A = 400, lu = 400, m_c = m_E = 100, no openings: full circle 1200π ≈ 3770,
   ''' corner 300π + 600 ≈ 1542.
   ''' </summary>
   Private Sub Get_u0_Value_Case7()
      Dim lu As Double = m_ucrit_fac * m_dm_crit
      Dim l As Double
      InRS.Save_Fall("fall5")
      Get_du_holes(lu, True)
      Dim lDiff As Double = (m_A + 2 * lu) * Math.PI - m_dui
      m_TempPerimeterType = Contracts.EnumDictionary.PerimeterType.CircleSpiral3x

      Dim duiSaved As Double = m_dui
      Get_du0_holes()
      m_u0 = Math.PI * m_A - m_du0
      Dim u0 As Double = m_u0

      InRS.Restore_Fall()
      Get_du_holes(lu, True)
      l = (m_A + 2 * lu) * Math.PI / 4 + m_A + m_c + m_E - m_dui
      If l < lDiff Then
         lDiff = l

         'Possible prefabricated perimeter
         '--------------------------------
         Dim a1 As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
         m_u0 = Math.Min((1 + Math.PI / 4) * m_A, Math.Min(3 * m_dm_crit, a1 + a1))
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If

      InRS.Save_Fall("fall6")
      Get_du_holes(lu, True)
      ' Edge layout along m_E: half circle plus m_A + 2 × m_E.
      l = (m_A + 2 * lu) * Math.PI / 2 + m_A + 2 * m_E - m_dui
      If l < lDiff Then
         lDiff = l

         'Possible prefabricated perimeter
         '--------------------------------
         Dim a1 As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
         m_u0 = Math.Min((1 + Math.PI / 2) * m_A, Math.Min(a1 + 3 * m_dm_crit, a1 + 2 * a1))
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If

      ' The saved case is restored and saved again so the second edge layout, along m_c, starts
      ' from a fresh copy.
      InRS.Restore_Fall()
      InRS.Save_Fall("fall6")
      Get_du_holes(lu, True)
      l = (m_A + 2 * lu) * Math.PI / 2 + m_A + 2 * m_c - m_dui
      If l < lDiff Then
         lDiff = l

         'Possible prefabricated perimeter
         '--------------------------------
         Dim a1 As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
         m_u0 = Math.Min((1 + Math.PI / 2) * m_A, Math.Min(a1 + 3 * m_dm_crit, a1 + 2 * a1))
         Get_du0_holes()
         m_u0 -= m_du0
         u0 = m_u0
      Else
         m_dui = duiSaved
         m_u0 = u0
      End If
      InRS.Restore_Fall()
   End Sub

   ''' <summary>
   ''' Sets the stud height m_ha and spacing m_ld, then fills the spacing fields. The height rounds
   ''' m_h − m_co − m_cu to a multiple of 10 and then shifts it by 5: with m_ha_aufrunden, 250
   ''' becomes Int(255 / 10) × 10 + 5 = 255, and without it 245; when rounding up, a value already
   ''' ending in 5, such as 245, is kept.
   ''' </summary>
   Protected Overrides Sub Get_Stud_ha_ld()
      Dim rest As Double
      If m_ha_aufrunden Then
         rest = (m_h - m_co - m_cu) / 10 - Int((m_h - m_co - m_cu) / 10)
         If rest > 0.49 And rest < 0.51 Then
            m_ha = m_h - m_co - m_cu
         Else
            m_ha = Int((m_h - m_co - m_cu + 5) / 10) * 10 + 5
         End If
      Else
         m_ha = Int((m_h - m_co - m_cu + 5) / 10) * 10 - 5
      End If

      AV.Init(m_ha, Me)
      ' Spacing bands by height, each truncated to a step of 20, 40, 60 or 80: m_ha = 255 gives
      ' Int(9.89) × 20 = 180, m_ha = 500 gives Int(9.75) × 40 = 360.
      If m_ha <= 435 Then
         m_ld = Int(m_ha * 0.0388) * 20
      ElseIf m_ha <= 775 Then
         m_ld = Int(m_ha * (0.02 - m_ha / 1000000)) * 40
      ElseIf m_ha <= 1195 Then
         m_ld = Int(m_ha * (0.0137 - m_ha / 1000000)) * 60
      Else
         m_ld = 40 + Int(m_ha * (0.01055 - m_ha / 1000000)) * 80
      End If

      ' Listed heights take fixed spacings instead of the band formula; 235 would otherwise give
      ' Int(9.12) × 20 = 180 but gets 170.
      Select Case m_ha
         Case 125
            m_ld = 100
         Case 155
            m_ld = 110
         Case 215
            m_ld = 150
         Case 235
            m_ld = 170
         Case 285
            m_ld = 210
         Case 365
            m_ld = 270
      End Select

      ' If 1.5 × m_ld lies above the smaller upper limit of m_GrenzeZoneC(1), or 0.5 × m_ld lies
      ' below the larger lower limit, the spacing is rebuilt from the limits of entry 4 and m_SK
      ' is set, which makes the type names list the spacings.
      With m_GrenzeZoneC(1)
         If 1.5 * m_ld > Math.Min(.ZulhmFakt * (1 + .MaxÜberPROZ / 100) * m_dm_crit, .ZulhmFakt * m_dm_crit + .MaxÜberCM * 10) Or
            0.5 * m_ld < Math.Max(0.35 * (1 - .MaxUnterPROZ / 100) * m_dm_crit, 0.35 * m_dm_crit - .MaxUnterCM * 10) Then

            ' New spacing from ZulhmFakt: with ZulhmFakt 0.75 and m_dm_crit 240, Int(0.75 × 240 /
            ' 30 × 2) × 10 = 120. If half of that is still too small it grows by 10, and if 1.5
            ' times the grown value then breaks the upper limit, Int(0.367 × m_dm_crit) × 2 is
            ' used, which is 176 for 240.
            m_ld = Int(m_GrenzeZoneC(4).ZulhmFakt * m_dm_crit / 30 * 2) * 10

            If 0.5 * m_ld < Math.Max(0.35 * (1 - m_GrenzeZoneC(4).MaxUnterPROZ / 100) * m_dm_crit, 0.35 * m_dm_crit - m_GrenzeZoneC(4).MaxUnterCM * 10) Then
               m_ld += 10
               If 1.5 * m_ld > Math.Min(m_GrenzeZoneC(4).ZulhmFakt * (1 + m_GrenzeZoneC(4).MaxÜberPROZ / 100) * m_dm_crit, m_GrenzeZoneC(4).ZulhmFakt * m_dm_crit + m_GrenzeZoneC(4).MaxÜberCM * 10) Then
                  m_ld = Int(0.367 * m_dm_crit) * 2
               End If
            End If
            m_SK = True

         End If
      End With
      ' The first and last distances are half a spacing, and every inner distance is a full
      ' spacing.
      m_l1 = m_ld / 2
      m_l2 = m_ld
      m_l3 = m_ld
      m_l4 = m_ld
      m_l5 = m_ld
      m_l6 = m_ld
      m_l7 = m_ld
      m_l8 = m_ld
      m_l9 = m_ld
      m_lu = m_ld / 2

   End Sub

   ''' <summary>
   ''' Computes the critical perimeter m_ucrit, its resistance and the reduced load per length
   ''' m_vEdcrit_m. For edge and corner cases whose edge distances exceed 3 × m_dm_crit, it first
   ''' tries the interior case; if the interior perimeter already carries the load, it keeps that
   ''' result, sets m_CalAsInternColumn and returns. Example with m_dm_crit 200: m_E = 700 &gt; 600
   ''' triggers the trial for case 2, while m_E = 150 &lt; 200 sets m_Abs1052_9.
   ''' </summary>
   Protected Overrides Sub Get_VRdct()
      Dim FallBack As Integer = m_Fall
      Dim CalAs1Fall As Boolean = False
      ' Both flags are cleared on every call so that a previous run cannot leave them set.
      m_CalAsInternColumn = False
      m_Abs1052_9 = False
      Select Case m_Fall
         Case 2
            If m_E > 3 * m_dm_crit Then
               m_Fall = 1
               CalAs1Fall = True
            ElseIf m_E < m_dm_crit Then
               m_Abs1052_9 = True
            End If
         Case 3
            If m_c > 3 * m_dm_crit Then
               m_Fall = 1
               CalAs1Fall = True
            ElseIf m_c < m_dm_crit Then
               m_Abs1052_9 = True
            End If
         Case 4
            If m_E > 3 * m_dm_crit And m_c > 3 * m_dm_crit Then
               m_Fall = 1
               CalAs1Fall = True
            ElseIf m_c < m_dm_crit Or m_E < m_dm_crit Then
               m_Abs1052_9 = True
            End If
         Case 6
            If m_E > 3 * m_dm_crit Then
               m_Fall = 5
               CalAs1Fall = True
            ElseIf m_E < m_dm_crit Then
               m_Abs1052_9 = True
            End If
         Case 7
            If m_E > 3 * m_dm_crit And m_c > 3 * m_dm_crit Then
               m_Fall = 5
               CalAs1Fall = True
            ElseIf m_c < m_dm_crit Or m_E < m_dm_crit Then
               m_Abs1052_9 = True
            End If
      End Select

      '''''''''''''''''''''''''''''''''''''''''''''
      'In the case of 2,3,4,6,7 and u4 < 6 * m_dm_crit the program
      'is calculating Fall 1 or 5 to detect if perimeter u4 is necessary
      '''''''''''''''''''''''''''''''''''''''''''''
      If CalAs1Fall Then
         ' The trial subtracts the area share from m_VEd, so the original load is kept and written
         ' back when the trial fails.
         Dim VEd As Double = m_VEd
         m_ucrit = Get_u(m_ucrit_fac * m_dm_crit)
         m_VRd_ct = m_vRd_ct_m_crit * m_ucrit

         ' A prestress below 0.0000009 counts as zero: no area share is subtracted, and both
         ' factored variants equal m_VEd × m_BETAfak.
         If m_SIGMA_0 > 0.0000009 Then
            ' Three loads are derived: the A0 variant subtracts ST.a × 100 × m_SIGMA_0, the
            ' stud-sizing variant subtracts m_Acrit_VRd_sy × m_SIGMA_0, and m_VEd itself loses
            ' m_Acrit × m_SIGMA_0, with m_Acrit recomputed for m_ls_Acrit.
            m_VEd_BetaFak_A0 = (m_VEd - ST.a * 100 * m_SIGMA_0) * m_BETAfak
            m_VEd_BetaFak_VRdsy = (m_VEd - m_Acrit_VRd_sy * m_SIGMA_0) * m_BETAfak
            m_Acrit = GetAcrit(m_ls_Acrit)
            m_VEd -= m_Acrit * m_SIGMA_0
         Else
            m_VEd_BetaFak_A0 = m_VEd * m_BETAfak
            m_VEd_BetaFak_VRdsy = m_VEd * m_BETAfak
         End If

         m_VEd_BetaFak = m_VEd * m_BETAfak

         m_vEdcrit_m = m_VEd_BetaFak / m_ucrit
         ' Success keeps the reduced m_VEd and the interior perimeter type; m_Fall is restored
         ' before returning because later steps still branch on the real case.
         If m_vEdcrit_m <= m_vRd_ct_m_crit Then
            m_CalAsInternColumn = True
            m_InnerPerimeterType = m_TempPerimeterType
            m_Fall = FallBack
            Return
         Else
            ' Failure restores the case and the load, and the calculation below repeats for the
            ' real geometry.
            m_Fall = FallBack
            m_VEd = VEd
         End If
      End If
      ' Normal path, also reached after a failed trial; the same reductions are applied to the
      ' real geometry's perimeter.
      m_ucrit = Get_u(m_ucrit_fac * m_dm_crit)
      m_VRd_ct = m_vRd_ct_m_crit * m_ucrit

      If m_SIGMA_0 > 0.0000009 Then
         m_VEd_BetaFak_A0 = (m_VEd - ST.a * 100 * m_SIGMA_0) * m_BETAfak
         m_VEd_BetaFak_VRdsy = (m_VEd - m_Acrit_VRd_sy * m_SIGMA_0) * m_BETAfak
         m_Acrit = GetAcrit(m_ls_Acrit)
         m_VEd -= m_Acrit * m_SIGMA_0
      Else
         m_VEd_BetaFak_A0 = m_VEd * m_BETAfak
         m_VEd_BetaFak_VRdsy = m_VEd * m_BETAfak
      End If

      m_VEd_BetaFak = m_VEd * m_BETAfak
      m_vEdcrit_m = m_VEd_BetaFak / m_ucrit

      m_InnerPerimeterType = m_TempPerimeterType

   End Sub

   ''' <summary>
   ''' The outer perimeter keeps the beta factor without reduction; its resistance is the outer
   ''' per-length value m_vRd_ct_m_a times m_ua_HDB.
   ''' </summary>
   Protected Overrides Sub Get_VRd_ct_a()
      m_BETA_red = m_BETAfak
      m_VRd_ct_a_HDB = m_vRd_ct_m_a * m_ua_HDB

   End Sub

   ''' <summary>
   ''' Decides whether a third stud is added. hu is 1.13 × Sqrt(m_A × m_B) for rectangles and m_A
   ''' for circles. Because And binds tighter than Or, three studs apply when m_d &gt; 500 with hu
   ''' &lt; 500 and the load above 0.85 × m_VRd_max_HDB, or when m_d &gt; 500 on a bottom plate. m_A
   ''' = m_B = 400 gives hu = 452; unlisted cases leave hu at 0.
   ''' </summary>
   Protected Overrides Sub Get_Is3Stud()
      Dim hu As Double
      Select Case m_Fall
         Case 1, 2, 3, 4, 9, 10
            hu = 1.13 * Math.Sqrt(m_A * m_B)
         Case 5, 6, 7
            hu = m_A
         Case 8
            hu = 1.13 * Math.Sqrt(m_A * m_A)
      End Select

      If m_d > 500 And hu < 500 And m_VEd_BetaFak > 0.85 * m_VRd_max_HDB Or m_d > 500 And m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
         m_Is3Stud = True
      Else
         m_Is3Stud = False
      End If
   End Sub

   ''' <summary>
   ''' Area enclosed by the critical perimeter at distance lw_crit from the column face. Edge and
   ''' corner cases take the smaller of the edge-bounded area and the full interior area. Case 1
   ''' with m_a1 = m_b1 = 300 and lw_crit = 400 gives 90000 + 480000 + 160000π ≈ 1072655. Case 10
   ''' has no branch and returns 0.
   ''' </summary>
   Protected Overrides Function GetAcrit(ByVal lw_crit As Double) As Double
      Dim hu_akrit_squ As Double
      Dim hu As Double
      Select Case m_Fall
         Case 1
            hu_akrit_squ = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2

         Case 2
            hu_akrit_squ = m_A * m_B + lw_crit * (m_A + 2 * m_B) + m_E * (m_A + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
            hu = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 3
            hu_akrit_squ = m_A * m_B + lw_crit * (2 * m_A + m_B) + m_c * (m_B + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
            hu = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 4
            hu_akrit_squ = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + Math.PI * lw_crit ^ 2 / 4
            hu = m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 5
            hu_akrit_squ = Math.PI * (m_A / 2 + lw_crit) ^ 2

         Case 6
            hu_akrit_squ = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
            hu = Math.PI * (m_A / 2 + lw_crit) ^ 2
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 7
            hu_akrit_squ = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 4 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
            hu = Math.PI * (m_A / 2 + lw_crit) ^ 2
            If hu < hu_akrit_squ Then hu_akrit_squ = hu
         Case 8
            hu_akrit_squ = m_B * (2 * m_A - m_B) + 2 * m_A * lw_crit + Math.PI * lw_crit ^ 2 / 4

         Case 9
            hu_akrit_squ = m_A * m_B + lw_crit * (m_A + 2 * m_B) + Math.PI * lw_crit ^ 2 / 2

      End Select
      Return hu_akrit_squ
   End Function

   ''' <summary>
   ''' Area variant for the bond proof: edge and corner cases use m_a1 and m_b1, the interior
   ''' alternative removes one side strip and a quarter circle, and the minimum of all candidates is
   ''' returned. Case 10 models a rounded oblong: with m_a1 = 600, m_b1 = 300 and lw_crit = 200 it
   ''' gives π × 350² + 300 × 700 ≈ 594845. Unlisted cases return 0.
   ''' </summary>
   Protected Function GetAcritBondProof(ByVal lw_crit As Double) As Double
      Dim hu_akrit_squ As Double = 0
      Dim hu As Double
      Select Case m_Fall
         Case 1
            hu_akrit_squ = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2
         Case 2
            hu_akrit_squ = m_a1 * m_b1 + lw_crit * (m_a1 + 2 * m_b1) + m_E * (m_a1 + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
            hu = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2
            hu -= (m_a1 * lw_crit + Math.PI * lw_crit ^ 2 / 4)
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 3
            hu_akrit_squ = m_a1 * m_b1 + lw_crit * (2 * m_a1 + m_b1) + m_c * (m_b1 + 2 * lw_crit) + Math.PI * lw_crit ^ 2 / 2
            hu = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2
            hu -= (m_b1 * lw_crit + Math.PI * lw_crit ^ 2 / 4)
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 4
            Dim hu_akrit_squ1 As Double = m_A * m_B + lw_crit * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + Math.PI * lw_crit ^ 2 / 4
            Dim hu_akrit_squ2u1 As Double = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2
            hu_akrit_squ2u1 -= (m_a1 * lw_crit + Math.PI * lw_crit ^ 2 / 4)
            Dim hu_akrit_squ2u2 As Double = m_a1 * m_b1 + 2 * lw_crit * (m_a1 + m_b1) + Math.PI * lw_crit ^ 2
            hu_akrit_squ2u2 -= (m_b1 * lw_crit + Math.PI * lw_crit ^ 2 / 4)
            Dim hu_akrit_squ2u As Double = (m_A * m_B + 2 * lw_crit * (m_A + m_B) + Math.PI * lw_crit ^ 2) / 2

            hu_akrit_squ = Math.Min(Math.Min(hu_akrit_squ1, hu_akrit_squ2u), Math.Min(hu_akrit_squ2u1, hu_akrit_squ2u2))

         Case 5
            hu_akrit_squ = Math.PI * (m_A / 2 + lw_crit) ^ 2

         Case 6
            hu_akrit_squ = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
            ' Case 6 compares with three quarters of the full circle area.
            hu = Math.PI * (m_A / 2 + lw_crit) ^ 2 * (3 / 4)
            If hu < hu_akrit_squ Then hu_akrit_squ = hu

         Case 7
            Dim hu_akrit_squ1 As Double = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 4 + (lw_crit + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
            Dim hu_akrit_squ2u1 As Double = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_E)
            Dim hu_akrit_squ2u2 As Double = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 2 + (m_A + 2 * lw_crit) * (m_A / 2 + m_c)

            Dim hu_akrit_squ2u As Double = Math.PI * (m_A / 2 + lw_crit) ^ 2 / 2
            hu_akrit_squ = Math.Min(Math.Min(hu_akrit_squ1, hu_akrit_squ2u), Math.Min(hu_akrit_squ2u1, hu_akrit_squ2u2))

         Case 8
            hu_akrit_squ = m_A * m_A + 2 * m_A * lw_crit + Math.PI * lw_crit ^ 2 / 4

         Case 9
            hu_akrit_squ = m_a1 * m_B + lw_crit * (m_a1 + 2 * m_B) + Math.PI * lw_crit ^ 2 / 2

         Case 10
            If m_A >= m_B Then
               hu_akrit_squ = Math.PI * (m_b1 / 2 + lw_crit) ^ 2 + (m_a1 - m_b1) * (m_b1 + 2 * lw_crit)
            Else
               hu_akrit_squ = Math.PI * (m_a1 / 2 + lw_crit) ^ 2 + (m_b1 - m_a1) * (m_a1 + 2 * lw_crit)
            End If

      End Select
      Return hu_akrit_squ

   End Function

   ''' <summary>
   ''' Area of the band between distances lui and lua, computed as outer area minus inner area for
   ''' each candidate shape; where several shapes exist, the smallest difference is returned.
   ''' GetBondProofValues passes lu − la / 2 and lu + la / 2. Case 5 with m_A = 400, lui = 300 and
   ''' lua = 500 gives π × (700² − 500²) ≈ 753982.
   ''' </summary>
   Protected Function GetAcrit_Au(ByVal lui As Double, ByVal lua As Double) As Double
      Dim hu_akrit_squ As Double = 0
      Dim hu_akrit_squi As Double = 0
      Dim hu_akrit_squa As Double = 0
      Select Case m_Fall
         Case 1
            hu_akrit_squi = m_a1 * m_b1 + 2 * lui * (m_a1 + m_b1) + Math.PI * lui ^ 2
            hu_akrit_squa = m_a1 * m_b1 + 2 * lua * (m_a1 + m_b1) + Math.PI * lua ^ 2
            hu_akrit_squ = hu_akrit_squa - hu_akrit_squi
         Case 2
            hu_akrit_squi = m_a1 * m_b1 + lui * (m_a1 + 2 * m_b1) + m_E * (m_a1 + 2 * lui) + Math.PI * lui ^ 2 / 2
            hu_akrit_squa = m_a1 * m_b1 + lua * (m_a1 + 2 * m_b1) + m_E * (m_a1 + 2 * lua) + Math.PI * lua ^ 2 / 2
            Dim hu_akrit_squi2 As Double = m_a1 * m_b1 + 2 * lui * (m_a1 + m_b1) + Math.PI * lui ^ 2
            hu_akrit_squi2 -= (m_a1 * lui + Math.PI * lui ^ 2 / 4)
            Dim hu_akrit_squa2 As Double = m_a1 * m_b1 + 2 * lua * (m_a1 + m_b1) + Math.PI * lua ^ 2
            hu_akrit_squa2 -= (m_a1 * lua + Math.PI * lua ^ 2 / 4)
            hu_akrit_squ = Math.Min(hu_akrit_squa - hu_akrit_squi, hu_akrit_squa2 - hu_akrit_squi2)
         Case 3
            hu_akrit_squi = m_a1 * m_b1 + lui * (2 * m_a1 + m_b1) + m_c * (m_b1 + 2 * lui) + Math.PI * lui ^ 2 / 2
            hu_akrit_squa = m_a1 * m_b1 + lua * (2 * m_a1 + m_b1) + m_c * (m_b1 + 2 * lua) + Math.PI * lua ^ 2 / 2
            Dim hu_akrit_squi2 As Double = m_a1 * m_b1 + 2 * lui * (m_a1 + m_b1) + Math.PI * lui ^ 2
            hu_akrit_squi2 -= (m_b1 * lui + Math.PI * lui ^ 2 / 4)
            Dim hu_akrit_squa2 As Double = m_a1 * m_b1 + 2 * lua * (m_a1 + m_b1) + Math.PI * lua ^ 2
            hu_akrit_squa2 -= (m_b1 * lua + Math.PI * lua ^ 2 / 4)
            hu_akrit_squ = Math.Min(hu_akrit_squa - hu_akrit_squi, hu_akrit_squa2 - hu_akrit_squi2)
         Case 4
            hu_akrit_squi = m_A * m_B + lui * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + Math.PI * lui ^ 2 / 4
            hu_akrit_squa = m_A * m_B + lua * (m_A + m_B + m_c + m_E) + m_E * (m_A + m_c) + m_c * m_B + Math.PI * lua ^ 2 / 4
            Dim hu_akrit_squ2u11 As Double = m_a1 * m_b1 + lui * (m_a1 + 2 * m_b1) + m_E * (m_a1 + 2 * lui) + Math.PI * lui ^ 2 / 2
            Dim hu_akrit_squ2u12 As Double = m_a1 * m_b1 + lua * (m_a1 + 2 * m_b1) + m_E * (m_a1 + 2 * lua) + Math.PI * lua ^ 2 / 2
            Dim hu_akrit_squ2u21 As Double = m_a1 * m_b1 + lui * (2 * m_a1 + m_b1) + m_c * (m_b1 + 2 * lui) + Math.PI * lui ^ 2 / 2
            Dim hu_akrit_squ2u22 As Double = m_a1 * m_b1 + lua * (2 * m_a1 + m_b1) + m_c * (m_b1 + 2 * lua) + Math.PI * lua ^ 2 / 2

            Dim hu_akrit_squ2ui As Double = (m_A * m_B + 2 * lui * (m_A + m_B) + Math.PI * lui ^ 2) / 2
            Dim hu_akrit_squ2ua As Double = (m_A * m_B + 2 * lua * (m_A + m_B) + Math.PI * lua ^ 2) / 2
            hu_akrit_squ = Math.Min(Math.Min(hu_akrit_squa - hu_akrit_squi, hu_akrit_squ2ua - hu_akrit_squ2ui),
                                    Math.Min(hu_akrit_squ2u12 - hu_akrit_squ2u11, hu_akrit_squ2u22 - hu_akrit_squ2u21))
         Case 5
            hu_akrit_squi = Math.PI * (m_A / 2 + lui) ^ 2
            hu_akrit_squa = Math.PI * (m_A / 2 + lua) ^ 2
            hu_akrit_squ = hu_akrit_squa - hu_akrit_squi
         Case 6
            hu_akrit_squi = Math.PI * (m_A / 2 + lui) ^ 2 / 2 + (m_A + 2 * lui) * (m_A / 2 + m_E)
            hu_akrit_squa = Math.PI * (m_A / 2 + lua) ^ 2 / 2 + (m_A + 2 * lua) * (m_A / 2 + m_E)
            Dim hu_akrit_squi2 As Double = Math.PI * (m_A / 2 + lui) ^ 2 * (3 / 4)
            Dim hu_akrit_squa2 As Double = Math.PI * (m_A / 2 + lua) ^ 2 * (3 / 4)

            hu_akrit_squ = Math.Min(hu_akrit_squa - hu_akrit_squi, hu_akrit_squa2 - hu_akrit_squi2)
         Case 7
            hu_akrit_squi = Math.PI * (m_A / 2 + lui) ^ 2 / 4 + (lui + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
            hu_akrit_squa = Math.PI * (m_A / 2 + lua) ^ 2 / 4 + (lua + m_A / 2) * (m_A + m_c + m_E) + (m_c + m_A / 2) * (m_E + m_A / 2)
            Dim hu_akrit_squi2u1 As Double = Math.PI * (m_A / 2 + lui) ^ 2 / 2 + (m_A + 2 * lui) * (m_A / 2 + m_E)
            Dim hu_akrit_squi2u2 As Double = Math.PI * (m_A / 2 + lui) ^ 2 / 2 + (m_A + 2 * lui) * (m_A / 2 + m_c)

            Dim hu_akrit_squa2u1 As Double = Math.PI * (m_A / 2 + lua) ^ 2 / 2 + (m_A + 2 * lua) * (m_A / 2 + m_E)
            Dim hu_akrit_squa2u2 As Double = Math.PI * (m_A / 2 + lua) ^ 2 / 2 + (m_A + 2 * lua) * (m_A / 2 + m_c)
            Dim hu_akrit_squi2 As Double = Math.PI * (m_A / 2 + lui) ^ 2 / 2
            Dim hu_akrit_squa2 As Double = Math.PI * (m_A / 2 + lua) ^ 2 / 2

            hu_akrit_squ = Math.Min(Math.Min(hu_akrit_squa - hu_akrit_squi, hu_akrit_squa2 - hu_akrit_squi2),
                                    Math.Min(hu_akrit_squa2u1 - hu_akrit_squi2u1, hu_akrit_squa2u2 - hu_akrit_squi2u2))

         Case 8
            hu_akrit_squi = m_A * m_A + 2 * m_A * lui + Math.PI * lui ^ 2 / 4
            hu_akrit_squa = m_A * m_A + 2 * m_A * lua + Math.PI * lua ^ 2 / 4

            hu_akrit_squ = hu_akrit_squa - hu_akrit_squi

         Case 9
            hu_akrit_squi = m_a1 * m_B + lui * (m_a1 + 2 * m_B) + Math.PI * lui ^ 2 / 2
            hu_akrit_squa = m_a1 * m_B + lua * (m_a1 + 2 * m_B) + Math.PI * lua ^ 2 / 2

            hu_akrit_squ = hu_akrit_squa - hu_akrit_squi

         Case 10
            If m_A >= m_B Then
               hu_akrit_squi = Math.PI * (m_b1 / 2 + lui) ^ 2 + (m_a1 - m_b1) * (m_b1 + 2 * lui)
               hu_akrit_squa = Math.PI * (m_b1 / 2 + lua) ^ 2 + (m_a1 - m_b1) * (m_b1 + 2 * lua)
            Else
               hu_akrit_squi = Math.PI * (m_a1 / 2 + lui) ^ 2 + (m_b1 - m_a1) * (m_a1 + 2 * lui)
               hu_akrit_squa = Math.PI * (m_a1 / 2 + lua) ^ 2 + (m_b1 - m_a1) * (m_a1 + 2 * lua)

            End If
            hu_akrit_squ = hu_akrit_squa - hu_akrit_squi
      End Select
      Return hu_akrit_squ

   End Function

   ''' <summary>
   ''' Builds the rail designations and element lengths for split elements. Elementteilung 1 splits
   ''' m_nStud into an inner element of 2 or 3 studs and outer elements of 2 or 3 studs;
   ''' Elementteilung 2 builds one element. Example with m_dA 14, m_ha 255, m_ld 180 and 5 studs:
   ''' inner HDB-14/255-2/360, outer HDB-14/255-3/540, and m_l = 900.
   ''' </summary>
   Protected Overrides Sub Get_Typ_Name()
      Dim typ As String
      m_typ = "HDB-" & m_dA & "/"
      typ = "HDB-" & m_dA & "/"

      If Elementteilung = 1 Then

         ' Stud counts outside 2 to 9 match no branch and leave the previous names and lengths.
         If m_nStud = 2 Then
            m_lel1 = m_ld * 2
            m_lel2 = 0
            m_lel3 = 0
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-2/" & m_lel1
            m_typaussen = "--"
         ElseIf m_nStud = 3 Then
            m_lel1 = m_ld * 3
            m_lel2 = 0
            m_lel3 = 0
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-3/" & m_lel1
            m_typaussen = "--"
         ElseIf m_nStud = 4 Then
            m_lel1 = m_ld * 2
            m_lel2 = m_ld * 2
            m_lel3 = 0
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-2/" & m_lel1
            m_typaussen = typ & m_ha & "-2/" & m_lel2
         ElseIf m_nStud = 5 Then
            m_lel1 = m_ld * 2
            m_lel2 = m_ld * 3
            m_lel3 = 0
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-2/" & m_lel1
            m_typaussen = typ & m_ha & "-3/" & m_lel2
         ElseIf m_nStud = 6 Then
            m_lel1 = m_ld * 2
            m_lel2 = m_ld * 2
            m_lel3 = m_ld * 2
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-2/" & m_lel1
            ' Several equal outer elements are written with a count prefix such as 2 x.
            m_typaussen = "2 x " & typ & m_ha & "-2/" & m_lel2
         ElseIf m_nStud = 7 Then
            m_lel1 = m_ld * 3
            m_lel2 = m_ld * 2
            m_lel3 = m_ld * 2
            m_lel4 = 0
            m_typinnen = m_typ & m_ha & "-3/" & m_lel1
            m_typaussen = "2 x " & typ & m_ha & "-2/" & m_lel2
         ElseIf m_nStud = 8 Then
            m_lel1 = m_ld * 2
            m_lel2 = m_ld * 2
            m_lel3 = m_ld * 2
            m_lel4 = m_ld * 2
            m_typinnen = m_typ & m_ha & "-2/" & m_lel1
            m_typaussen = "3 x " & typ & m_ha & "-2/" & m_lel2
         ElseIf m_nStud = 9 Then
            m_lel1 = m_ld * 3
            m_lel2 = m_ld * 2
            m_lel3 = m_ld * 2
            m_lel4 = m_ld * 2
            m_typinnen = m_typ & m_ha & "-3/" & m_lel1
            m_typaussen = "3 x " & typ & m_ha & "-2/" & m_lel2
         End If
      ElseIf Elementteilung = 2 Then
         ' Indexes run from 0 to 12; entries above m_nStud stay 0, so the matching m_l fields
         ' become 0.
         Dim lel(12) As Double
         Dim i As Integer
         m_SK = False

         m_lu = 75
         If m_Small_Interval Then
            ' The length is 0.35 times, twice 0.325 times, and then 0.5 or 0.75 times m_dm_crit
            ' per extra stud, each rounded, plus the end m_lu = 75; m_dm_crit 200 with 5 studs and
            ' the small interval gives 70 + 130 + 200 + 75 = 475. Math.Round rounds halves to
            ' even.
            m_lel1 = Math.Round(0.35 * m_dm_crit) + 2 * Math.Round(0.325 * m_dm_crit) + (m_nStud - 3) * Math.Round(0.5 * m_dm_crit)
         Else
            m_lel1 = Math.Round(0.35 * m_dm_crit) + 2 * Math.Round(0.325 * m_dm_crit) + (m_nStud - 3) * Math.Round(0.75 * m_dm_crit)
         End If
         m_lel1 += m_lu
         lel(1) = Math.Round(0.35 * m_dm_crit)
         lel(2) = Math.Round(0.325 * m_dm_crit)
         lel(3) = lel(2)
         If m_Small_Interval Then
            For i = 4 To m_nStud : lel(i) = Math.Round(0.5 * m_dm_crit) : Next i
         Else
            For i = 4 To m_nStud : lel(i) = Math.Round(0.75 * m_dm_crit) : Next i
         End If

         m_l1 = lel(1)
         m_l2 = lel(2)
         m_l3 = lel(3)
         m_l4 = lel(4)
         m_l5 = lel(5)
         m_l6 = lel(6)
         m_l7 = lel(7)
         m_l8 = lel(8)
         m_l9 = lel(9)
         m_l10 = lel(10)
         m_l11 = lel(11)
         m_l12 = lel(12)
         m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
         m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
         ' With 5 studs the name reads HDB-14/255-5/475 (70/65/65/2x100/75); Replace then drops a
         ' single 1x, so 4 studs show /100 instead of /1x100.
         If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & m_nStud - 3 & "x" & m_l4
         m_typaussen = "--"

         m_typinnen = m_typinnen & "/" & m_lu & ")"
         m_typinnen = Replace(m_typinnen, "1x", "")
         m_lel2 = 0
         m_lel3 = 0
         m_lel4 = 0
         m_l = m_lel1

      End If
      ' The overall length is the sum of the element lengths and overrides the value set just
      ' above.
      m_l = m_lel1 + m_lel2 + m_lel3 + m_lel4

      'Sonderkran
      If m_SK = True Then
         ' With m_SK set, the individual spacings are appended for elements of two or three studs.
         If m_typinnen.Contains("-2/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
         If m_typinnen.Contains("-3/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"

         If Elementteilung = 2 Then
            If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & 2 * m_l2 & "/" & m_lu & ")"
            If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & 2 * m_l2 & "/" & 2 * m_l3 & "/" & m_lu & ")"
         Else
            If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
            If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"

         End If
      End If

   End Sub

   ''' <summary>
   ''' Builds designations for complete elements by type. The LANLADEX types use the clear height
   ''' less 15 as ha and an overhang that depends on diameter; the others keep 75.
   ''' </summary>
   Protected Overrides Sub Get_Typ_Name_complete()
      Dim i As Integer

      Dim lel(12) As Double
      ' Default end distance; the LANLADEX kinds override it by diameter and keep 75 for diameters
      ' not listed.
      m_lu = 75
      Select Case HDBArt

         Case EnumDictionary.eHDBArt.HDB_F
            m_typ = "HDB-F-" & m_dA & "/"
            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
         Case EnumDictionary.eHDBArt.LANLADEX_31
            m_typ = "31"
            m_ha = m_h - co - cu - 15
            m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
            Select Case m_dA
               Case 14 : m_lu = 30
               Case 20 : m_lu = 40
               Case 24 : m_lu = 50
            End Select
         Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
            m_ha = m_h - co - cu - 15
            m_typ = "D" & m_dA & "-"
            m_typinnen = m_typ & Format(m_nStud, "00") & "-" & m_ha & "-"
            Select Case m_dA
               Case 14, 18, 20 : m_lu = 40
               Case 24 : m_lu = 60
            End Select
         Case EnumDictionary.eHDBArt.LANLADEX_32
            m_typ = "32"
            m_ha = m_h - co - cu - 15
            m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
            Select Case m_dA
               Case 10 : m_lu = 30
               Case 14, 16 : m_lu = 40
               Case 20 : m_lu = 50
               Case 25 : m_lu = 60
            End Select
         Case Else
            m_typ = "HDB-" & m_dA & "/"
            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
      End Select

      If Elementteilung = 1 Then
         ' The first two spacings are 0.5 × m_dm_crit and the rest 0.75 × m_dm_crit; with
         ' m_dm_crit 200, 4 studs and HDBcomplete this gives 200 + 300 + 75 = 575, named
         ' HDB-14/255-4/575 (100/100/2x150/75).
         m_lel1 = 2 * Math.Round(0.5 * m_dm_crit) + (m_nStud - 2) * Math.Round(0.75 * m_dm_crit)
         If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 += m_lu

         lel(1) = Math.Round(0.5 * m_dm_crit)
         lel(2) = lel(1)
         For i = 3 To m_nStud : lel(i) = Math.Round(0.75 * m_dm_crit) : Next i

         ' LANLADEX_31 and LANLADEX_32 add 30 to the first spacing and the total;
         ' LANLADEX_RISS_31 adds 20.
         If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
            lel(1) += 30
            m_lel1 += 30
         End If
         If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
            lel(1) += 20
            m_lel1 += 20
         End If

         m_l1 = lel(1)
         m_l2 = lel(2)
         m_l3 = lel(3)
         m_l4 = lel(4)
         m_l5 = lel(5)
         m_l6 = lel(6)
         m_l7 = lel(7)
         m_l8 = lel(8)
         m_l9 = lel(9)
         m_l10 = lel(10)
         m_l11 = lel(11)
         m_l12 = lel(12)
         m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2
         If m_nStud > 2 Then m_typinnen = m_typinnen & "/" & m_nStud - 2 & "x" & m_l3

      ElseIf Elementteilung = 2 Then
         ' The split layout mirrors Get_Typ_Name with 0.35, 0.325, 0.325 and then 0.5 × m_dm_crit,
         ' always using the small interval.
         m_lel1 = Math.Round(0.35 * m_dm_crit) + 2 * Math.Round(0.325 * m_dm_crit) + (m_nStud - 3) * Math.Round(0.5 * m_dm_crit)
         If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 += m_lu
         lel(1) = Math.Round(0.35 * m_dm_crit)
         lel(2) = Math.Round(0.325 * m_dm_crit)
         lel(3) = lel(2)
         For i = 4 To m_nStud : lel(i) = Math.Round(0.5 * m_dm_crit) : Next i

         If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
            lel(1) += 30
            m_lel1 += 30
         End If
         If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
            lel(1) += 20
            m_lel1 += 20
         End If
         m_l1 = lel(1)
         m_l2 = lel(2)
         m_l3 = lel(3)
         m_l4 = lel(4)
         m_l5 = lel(5)
         m_l6 = lel(6)
         m_l7 = lel(7)
         m_l8 = lel(8)
         m_l9 = lel(9)
         m_l10 = lel(10)
         m_l11 = lel(11)
         m_l12 = lel(12)
         m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
         If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & m_nStud - 3 & "x" & m_l4
      End If
      ' HDB_F closes with cu / 10 formatted to one decimal instead of the end distance, and m_lu
      ' is added to m_lel1 only after the name is built, so the name shows the length without it
      ' while m_l includes it.
      If HDBArt = EnumDictionary.eHDBArt.HDB_F Then
         m_typinnen = m_typinnen & ") cu = " & Format(cu / 10, "0.0") & " cm"
      Else
         m_typinnen = m_typinnen & "/" & m_lu & ")"
      End If
      m_typinnen = Replace(m_typinnen, "1x", "")
      If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 += m_lu
      m_l = m_lel1

   End Sub

   ''' <summary>
   ''' Sets the inner and outer tangential spacing limits. Prefabricated slabs with a bond proof
   ''' other than LatticeGridersOnly, in cases other than 1 and 5, start from a thickness rule (2 ×
   ''' m_h up to 300, 600 up to 600, h above) and are then capped; everything else uses 1.7 × m_d
   ''' and 3.5 × m_d. Example m_h = 250, m_d = 210: inner Min(500, 357) = 357, outer Min(500, 735) =
   ''' 500.
   ''' </summary>
   Protected Overrides Sub SetDistanceLimits()

      If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab And (m_BondProof IsNot Nothing AndAlso m_BondProof.BoundProofType <> Project.EBondProofTypes.LatticeGridersOnly) And
              (m_Fall <> 1 And m_Fall <> 5) Then
         Select Case m_h
            Case Is <= 300
               zulElemabst = 2 * m_h
               m_S_tang_Max_Outside = 2 * m_h
               zulElemabst_Aussen = 2 * m_h
            Case Is <= 600
               zulElemabst = 600
               m_S_tang_Max_Outside = 600
               zulElemabst_Aussen = 600
            Case Else
               zulElemabst = h
               m_S_tang_Max_Outside = h
               zulElemabst_Aussen = h
         End Select
         zulElemabst = Math.Min(zulElemabst, 1.7 * m_d)
         m_S_tang_Max_Outside = Math.Min(m_S_tang_Max_Outside, 3.5 * m_d)
         zulElemabst_Aussen = Math.Min(zulElemabst_Aussen, 3.5 * m_d)
      Else
         zulElemabst = 1.7 * m_d
         m_S_tang_Max_Outside = 3.5 * m_d
         zulElemabst_Aussen = 3.5 * m_d
      End If

   End Sub

   ''' <summary>
   ''' For bottom plates, searches the distance m_ls_Acrit that minimises m_BETAfak × m_SIGMA_0 ×
   ''' GetAcrit(l) + sa / l × Get_u(l) between 0.001 and 2.5 × m_dm_crit. Each pass samples 10
   ''' points and keeps the neighbours of the lowest, stopping when the step falls below 0.00001.
   ''' </summary>
   Protected Overridable Sub Get_VRdc_acrit()

      Dim lui_top As Double = Math.Min(m_lx, m_ly) * 0.23
      ' k is capped at 3; the default spans give 920 / 250 = 3.68 for m_dm_crit 250, so k = 3.
      Dim k As Double = Math.Min(3, lui_top / m_dm_crit)
      Dim lu_end As Double = 0.001
      Dim lu_begin As Double = 2.5 * m_dm_crit

      ' m_A0 takes ST.a × 100 only on this path; SetDefaultValues, called earlier in Calculation,
      ' leaves it 0 for other slabs.
      m_A0 = ST.a * 100
      Dim Diff As Double = 0.00001
      Dim n As Integer = 10
      Dim VRdc(n) As Double
      Dim lu_step As Double

      ' sa holds every factor that does not depend on the distance, so each sample only needs sa /
      ' l × Get_u(l).
      Dim sa As Double = 0.12 / m_GAMMA_C * k ^ 0.4 * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * 2 * m_dm_crit * m_dm_crit
      Dim index As Integer = 0
      Do
         index += 1

         ' On the first pass with m_dm_crit 200, the step is (500 − 0.001) / 10 ≈ 50.
         lu_step = (lu_begin - lu_end) / n

         Dim minValue As Integer
         For i As Integer = 0 To n - 1
            m_ls_Acrit = lu_end + i * lu_step
            m_VRdc_1_1 = sa / m_ls_Acrit * Get_u(m_ls_Acrit)
            m_Acrit = GetAcrit(m_ls_Acrit)
            VRdc(i) = m_BETAfak * m_SIGMA_0 * m_Acrit + m_VRdc_1_1
         Next

         minValue = 0
         Dim minVRd As Double = VRdc(0)
         For i As Integer = 0 To n - 1
            If VRdc(i) < minVRd Then
               minValue = i
               minVRd = VRdc(i)
            End If
         Next
         If Not lu_step < Diff Then
            Select Case minValue
               ' Only indexes 0 to n − 1 are filled, so GetUpperBound(0) − 1 = 9 is the last
               ' sample. A minimum at either end narrows the interval to the outermost step;
               ' otherwise it narrows to the two neighbouring samples.
               Case 0
                  lu_begin = lu_end + lu_step
               Case VRdc.GetUpperBound(0) - 1
                  lu_end = lu_begin - lu_step
               Case Else
                  lu_begin = lu_end + (minValue + 1) * lu_step
                  lu_end = lu_end + (minValue - 1) * lu_step
            End Select

         End If
      Loop Until lu_step < Diff
      ' After the loop, lu_end lies next to the minimum; it is capped at 2 × m_dm_crit, and the
      ' value, area and perimeter are recomputed there. The expression written out equals sa /
      ' m_ls_Acrit × Get_u(m_ls_Acrit).
      m_ls_Acrit = Math.Min(2 * m_dm_crit, lu_end)
      m_VRdc_1_1 = 0.12 / m_GAMMA_C * k ^ 0.4 * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * 2 * m_dm_crit / m_ls_Acrit * Get_u(m_ls_Acrit) * m_dm_crit
      m_Acrit = GetAcrit(m_ls_Acrit)
      m_ucrit_ls_Acrit = Get_u(m_ls_Acrit)
      ' Stud sizing uses the area at the smaller of m_ls_Acrit and m_dm_crit.
      m_Acrit_VRd_sy = GetAcrit(Math.Min(m_ls_Acrit, m_dm_crit))
   End Sub

   ''' <summary>
   ''' Clears values that only some paths recompute, so a run that skips them does not report the
   ''' numbers of an earlier run.
   ''' </summary>
   Protected Sub SetDefaultValues()
      m_ua_HDB = 0
      m_erf_ls = 0
      m_A0 = 0
      m_ucrit_ls_Acrit = 0
   End Sub

   ''' <summary>
   ''' Minimum ratio from moments: the factors a and b depend on the case string in ST.Fall, and a ×
   ''' m_VEd × 1.15 / (450 × m_d²) × 100 is rounded up to 2 decimals. Example m_VEd 500000, m_d 200,
   ''' a 0.125: 71875 / 18000000 × 100 = 0.3993, which rounds up to 0.40. Case strings not listed
   ''' leave a and b at 0.
   ''' </summary>
   Protected Overridable Sub GetMinRohM()
      Dim a As Double
      Dim b As Double
      Select Case ST.Fall
         Case "fall1", "fall5"
            a = 0.125
            b = 0.125
         Case "fall2"
            a = 0.25
            b = 0.125
         Case "fall3"
            a = 0.125
            b = 0.25
         Case "fall4"
            a = 0.5
            b = 0.5
         Case "fall6"
            a = 0.25
            b = 0.125
         Case "fall7"
            a = 0.5
            b = 0.5
         Case "fall8"
            a = 0.5
            b = 0.5
         Case "fall9"
            a = 0.125
            b = 0.25
         Case "fall11"
            a = 0.25
            b = 0.125
      End Select

      m_min_roh_Mx = SellaVia.Math.MathPlus.RoundUp(a * m_VEd * 1.15 / (450 * m_d ^ 2) * 100, 2)
      m_min_roh_My = SellaVia.Math.MathPlus.RoundUp(b * m_VEd * 1.15 / (450 * m_d ^ 2) * 100, 2)
      ' The combined minimum is the geometric mean of both directions.
      m_min_roh_M = Math.Sqrt(m_min_roh_Mx * m_min_roh_My)
   End Sub

   ''' <summary>
   ''' Chooses the smallest selected diameter whose two studs (three for m_Is3Stud) cover the area
   ''' per rail m_AsC / m_Elementanzahl. Example area 250: 2 × 78.5 and 2 × 113.1 are too small,
   ''' while 2 × 153.9 = 307.9 fits, so 14 is chosen if m_select14 is set. When nothing fits, m_dA
   ''' stays 0 and m_anord is incremented, which Calculation detects through m_dA &lt; 1.
   ''' </summary>
   Protected Overrides Sub Get_Stud_select()

      Dim AsC_je_st As Double = m_AsC / m_Elementanzahl
      Elementteilung = 1
      m_dA = 0
      If m_Is3Stud = False Then
         If AsC_je_st <= 2 * Math.PI * (10 / 2) ^ 2 And m_select10 = True Then
            m_dA = 10
         ElseIf AsC_je_st <= 2 * Math.PI * (12 / 2) ^ 2 And m_select12 = True Then
            m_dA = 12
         ElseIf AsC_je_st <= 2 * Math.PI * (14 / 2) ^ 2 And m_select14 = True Then
            m_dA = 14
         ElseIf AsC_je_st <= 2 * Math.PI * (16 / 2) ^ 2 And m_select16 = True Then
            m_dA = 16
         ElseIf AsC_je_st <= 2 * Math.PI * (18 / 2) ^ 2 And m_select18 = True Then
            m_dA = 18
         ElseIf AsC_je_st <= 2 * Math.PI * (20 / 2) ^ 2 And m_select20 = True Then
            m_dA = 20
         ElseIf AsC_je_st <= 2 * Math.PI * (24 / 2) ^ 2 And m_select24 = True Then
            m_dA = 24
         ElseIf AsC_je_st <= 3 * Math.PI * (24 / 2) ^ 2 / m_AscCorrection And m_select24 = True Then
            If m_ThreeStudC_accept Then
               If m_nStud < m_max_nStud Then
                  m_nStud += 1
                  m_dA = 24
                  Elementteilung = 2
               End If
            Else
               ' For the Sonder group, m_anord only grows while it is below 100.
               If m_Anordnungsgruppe <> "Sonder" Or m_anord < 100 Then m_anord += 1
            End If
         ElseIf AsC_je_st <= 2 * Math.PI * (25 / 2) ^ 2 And m_select25 = True Then
            m_dA = 25
         ElseIf AsC_je_st <= 3 * Math.PI * (25 / 2) ^ 2 / m_AscCorrection And m_select25 = True Then
            If m_ThreeStudC_accept Then
               If m_nStud < m_max_nStud Then
                  m_nStud += 1
                  m_dA = 25
                  Elementteilung = 2
               End If
            Else
               If m_Anordnungsgruppe <> "Sonder" Or m_anord < 100 Then m_anord += 1
            End If
         Else
            If m_Anordnungsgruppe <> "Sonder" Or m_anord < 100 Then m_anord += 1
         End If
      Else '3 Anker aktiv
         ' Three-stud path: the capacity is three studs, reduced by m_AscCorrection from 20
         ' upward, and every choice forces Elementteilung 2.
         If AsC_je_st <= 3 * Math.PI * (10 / 2) ^ 2 And m_select10 = True Then
            m_dA = 10
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (12 / 2) ^ 2 And m_select12 = True Then
            m_dA = 12
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (14 / 2) ^ 2 And m_select14 = True Then
            m_dA = 14
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (16 / 2) ^ 2 And m_select16 = True Then
            m_dA = 16
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (18 / 2) ^ 2 And m_select18 = True Then
            m_dA = 18
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (20 / 2) ^ 2 / m_AscCorrection And m_select20 = True Then
            m_dA = 20
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (24 / 2) ^ 2 / m_AscCorrection And m_select24 = True Then
            m_dA = 24
            Elementteilung = 2
         ElseIf AsC_je_st <= 3 * Math.PI * (25 / 2) ^ 2 / m_AscCorrection And m_select25 = True Then
            m_dA = 25
            Elementteilung = 2
         Else
            If m_Anordnungsgruppe <> "Sonder" Or m_anord < 100 Then m_anord += 1
         End If
      End If

   End Sub

   ''' <summary>
   ''' Returns False, which stops Calculation, when the shared flag is on and the minimum ratio from
   ''' moments exceeds m_roh or m_roh_crit by more than eps. It also fails with messages off or
   ''' during write-back; otherwise an options request is raised, and any answer but Cancel sets
   ''' m_IsRepeated. Example: a minimum of 0.52 against m_roh 0.5 fails.
   ''' </summary>
   Protected Overridable Function RohGreaterEqualMinRoh_MinMoments() As Boolean
      GetMinRohM()

      Dim min_roh_M As Double
      min_roh_M = Math.Round(m_min_roh_M, 2)
      Dim eps As Double = 0.0001
      If m_RohGreaterEqualMinRohIsError And (min_roh_M > m_roh + eps Or min_roh_M > m_roh_crit + eps) Then
         Dim vOpt As Contracts.IOptionsRequest

         ' Error 100 is set before the branches, so the yes/no request path for a minimum above
         ' max_roh also carries it.
         If min_roh_M > max_roh Then m_ErrorCode = 100

         If Not m_ShowMessage Or m_IsDataWritingBack Then
            m_ErrorCode = 100
            Return False
         ElseIf min_roh_M <= max_roh Then
            vOpt = GetReinforcementRationOptionsRequest("MinRoh", m_min_roh_Mx,
                                                        m_min_roh_My, min_roh_M, max_roh)
            OnRequesting(vOpt)
            If vOpt.Answer.ID <> "Cancel" Then
               m_IsRepeated = True
               Return False
            Else
               m_ErrorCode = 100
               Return False
            End If
         Else
            ' The answer to this request is not read here; the method returns False.
            Dim vx As New ParameterRequest(Of Contracts.YesNoRequest)("RohGreaterEqualMinRoh")

            vx.Params.Add("min_roh_Mx", m_min_roh_Mx)
            vx.Params.Add("min_roh_My", m_min_roh_My)
            vx.Params.Add("min_roh_M", min_roh_M)
            vx.Params.Add("max_roh_M", max_roh)
            OnRequesting(vx)
            Return False
         End If
      End If
      Return True
   End Function

   ''' <summary>
   ''' Fails with error 1100 when m_roh or m_roh_crit exceeds max_roh, rounded to 2 decimals, by
   ''' more than eps; the OK request is skipped during write-back, but the error is not.
   ''' </summary>
   Protected Function RohGreaterMaxRoh() As Boolean
      Dim maxroh As Double = Math.Round(max_roh, 2)
      Dim eps As Double = 0.0001
      If maxroh < m_roh - eps Or maxroh < m_roh_crit - eps Then
         If Not m_IsDataWritingBack Then
            OnRequesting(New ParameterRequest(Of Contracts.OkRequest)("RohGreaterMaxRoh", Nothing,
                                                                     New KeyValuePair(Of String, Double)("roh", m_roh),
                                                                     New KeyValuePair(Of String, Double)("maxRoh", maxroh)))
         End If

         m_ErrorCode = 1100
         Return False
      Else
         Return True

      End If

   End Function

   ''' <summary>
   ''' Main design sequence; each failed check sets m_ErrorCode or IsOk and leaves early, so later
   ''' fields keep the values from earlier steps or from SetDefaultValues.
   ''' </summary>
   Protected Overrides Sub Calculation()

      Dim ZA As Integer

      VARIABLE.D = m_A
      VARIABLE.B = m_B

      ' Must come first, because kappa, the perimeters and all resistances use m_dm_crit. Example:
      ' m_d 220 with penetration depth 20 gives 200.
      m_dm_crit = m_d - m_hA_PenetrationDepth

      ' The ratio checks run on m_roh as given; the overwrite with m_roh_crit and the clamp to
      ' max_roh come later.
      If Me.RohGreaterEqualMinRoh_MinMoments() Then
         If Me.RohGreaterMaxRoh Then

            ' fck 30 gives 0.21 × 9.655 = 2.03, rounded to 2.0; fck 60 gives 1.484 × ln(7.8) =
            ' 3.05, rounded to 3.0.
            If m_fck <= 50 Then
               m_fctk_005 = Math.Round(0.21 * m_fck ^ (2 / 3), 1)
            Else
               m_fctk_005 = Math.Round(1.484 * Math.Log(1 + (m_fck + 8) / 10), 1)
            End If

            '############################
            '  Vorbelegung der Konstanten
            '############################
            Me.SetDefaultValues()

            ' Prefabricated slabs exclude the 24 and 25 diameters from stud selection.
            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
               m_select24 = False
               m_select25 = False
            End If

            If m_WithImputRoh_a = False Then m_roh = m_roh_crit
            m_ConstructiveDIN4149 = False
            m_HDBcompleteAs2er3er = False
            m_ErrorCode = 0

            ' Reinforcement is assumed required; only the final Else, reached when no check is
            ' exceeded, clears it.
            m_Is_As_necessary = True
            m_BondProofValuesList.Clear()

            ' Case 10 has no branch and keeps the previous m_PerimeterType.
            Select Case m_Fall
               Case 1, 5
                  m_PerimeterType = Contracts.EnumDictionary.PerimeterType.InnerColumn
               Case 2, 3, 6
                  m_PerimeterType = Contracts.EnumDictionary.PerimeterType.OuterColumn
               Case 4, 7
                  m_PerimeterType = Contracts.EnumDictionary.PerimeterType.OuterCornerColumn
               Case 8
                  m_PerimeterType = Contracts.EnumDictionary.PerimeterType.BladeColumn
               Case 9
                  m_PerimeterType = Contracts.EnumDictionary.PerimeterType.Tension
            End Select

            IsBladeColumn()

            ' m_dm_crit 200 gives exactly 2 and 250 gives 1.894; shallower depths are capped at 2.
            m_kappa = 1 + Math.Sqrt(200 / m_dm_crit)
            If m_kappa > 2 Then m_kappa = 2
            m_fyd = m_fyk / m_GAMMA_S
            ' Clamping here only removes differences within eps, since larger excesses already
            ' failed RohGreaterMaxRoh.
            m_roh_crit = Math.Min(max_roh, m_roh_crit)
            m_roh = Math.Min(max_roh, m_roh)
            ' Concrete resistance per perimeter length, multiplied by m_dm_crit; VRdCtM divides
            ' that factor out again.
            m_vRd_ct_m_crit = (0.18 / m_GAMMA_C * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) + 0.1 * m_SIGMA_cp) * m_dm_crit
            ' The outer perimeter uses the full m_d for both kappa and the depth factor.
            Dim kappa_a As Double = Math.Min(2, 1 + Math.Sqrt(200 / m_d))
            m_vRd_ct_m_a = (0.18 / m_GAMMA_C * kappa_a * (m_roh_crit * m_fck) ^ (1 / 3) + 0.1 * m_SIGMA_cp) * m_d
            ' Only bottom plates get an area deduction; other slabs set the distance and area to
            ' 0, so the area terms in the checks below vanish.
            If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
               Get_VRdc_acrit()
            Else
               m_ls_Acrit = 0
               m_Acrit = 0
            End If
            ' Seeds the value that the outer perimeter property VRdCtM1 reads.
            m_vRd_ct_m = m_vRd_ct_m_crit
            ' Order matters: Get_VRdct sets m_InnerPerimeterType, which Get_u0_Value compares with
            ' m_PerimeterType.
            Get_VRdct()
            Get_u0_Value()

            ' Pre-factor by geometry: 13.5 for interior, 11 for edge and tension, 6 for corner and
            ' blade; case 10 keeps the previous value.
            Select Case m_Fall
               Case 1, 5
                  m_VRdMaxPreFactor = 13.5
               Case 2, 3, 6, 9
                  m_VRdMaxPreFactor = 11
               Case 4, 7, 8
                  m_VRdMaxPreFactor = 6
            End Select

            ' VRd_max = factor × Sqrt(m_dm_crit / m_u0) × resistance per length × m_u0, so the
            ' per-length value is factor × Sqrt(m_dm_crit / m_u0) × m_vRd_ct_m_crit. Example with
            ' factor 13.5, m_dm_crit 200 and m_u0 1200: 13.5 × 0.408 = 5.51 times m_vRd_ct_m_crit.
            m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Sqrt(m_dm_crit / m_u0) * m_vRd_ct_m_crit * m_u0
            m_vRd_max_m = m_VRd_max_HDB / m_u0

            '###############################################
            ' Prüfung ob die Verdübelung möglich ist
            '###############################################

            If (Not m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate And m_vEdcrit_m > m_vRd_ct_m_crit) Or
                (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate And m_VEd_BetaFak > m_VRdc_1_1) Or
                (m_VEd_BetaFak + m_Acrit * m_SIGMA_0 * m_BETAfak - ST.a * 100 * m_SIGMA_0 * m_BETAfak > m_VRd_max_HDB) Then

               ' Reached when the concrete alone is exceeded (the per-length check for ordinary
               ' slabs, m_VRdc_1_1 for bottom plates) or when the load net of the area terms
               ' exceeds m_VRd_max_HDB. The latter, with studs, is error 10 and ends the run.
               If m_WithHDB AndAlso m_VEd_BetaFak + m_Acrit * m_SIGMA_0 * m_BETAfak - ST.a * 100 * m_SIGMA_0 * m_BETAfak > m_VRd_max_HDB Then
                  m_ErrorCode = 10
                  ' Required ratio: the load is divided by the VRd_max expression without the
                  ' ratio term, cubed and divided by fck, which inverts the cube root in the
                  ' resistance; the m_SIGMA_cp part is left out. The result is rounded up to 2
                  ' decimals.
                  m_erf_roh = SellaVia.Math.MathPlus.RoundUp((((m_VEd_BetaFak + m_Acrit * m_SIGMA_0 * m_BETAfak - ST.a * 100 * m_SIGMA_0 * m_BETAfak) /
                       (m_VRdMaxPreFactor * Math.Sqrt(m_dm_crit / m_u0) * m_dm_crit * 0.18 / m_GAMMA_C * m_kappa * m_u0)) ^ 3) / m_fck, 2)
                  ' The increase request is only raised when the required ratio is within max_roh;
                  ' otherwise, or when the request is declined, the error message is shown unless
                  ' writing back. Either way, nothing more runs in this branch.
                  If Not (m_erf_roh <= max_roh AndAlso VEdGreaterVRdmaxIncreaseRohRequest()) AndAlso Not m_IsDataWritingBack Then
                     OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                     Exit Sub
                  End If

               Else
                  'Berechnung Verhältnis kappaS:
                  m_kappaS = 0.7 + 0.3 * (m_dm_crit - 400) / 400
                  ' kappaS is derived from m_dm_crit and clamped to the range 0.7 to 1: 600 gives
                  ' 0.85, and 300 gives 0.7.
                  If m_kappaS < 0.7 Then m_kappaS = 0.7
                  If m_kappaS > 1 Then m_kappaS = 1

                  If m_WithHDB = True Then
                     If Get_erfls() = False Then
                        IsOk = False
                        Exit Sub
                     End If

                     ' m_dm_crit 500 gives 1 + 0.6 × 300 / 600 = 1.3.
                     If m_dm_crit <= 200 Then
                        m_nue = 1
                     ElseIf m_dm_crit <= 800 Then
                        m_nue = 1 + 0.6 * (m_dm_crit - 200) / 600
                     Else
                        m_nue = 1.6
                     End If

                     ' Required stud area for the load net of m_Acrit_VRd_sy × m_SIGMA_0; for
                     ' example, load 400000, m_nue 1.3 and fyd 500 / 1.15 give 400000 × 1.3 /
                     ' 434.8 ≈ 1196.
                     m_AsC = m_VEd_BetaFak_VRdsy * m_nue / m_fyd
                     m_max_nStud = 8
                     m_ThreeStudC_accept = False

                     ' Bar counts per diameter, rounded up: 1196 / 78.5 = 15.2 gives 16 for
                     ' diameter 10.
                     m_nds10 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (10 / 2) ^ 2))
                     m_nds12 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (12 / 2) ^ 2))
                     m_nds14 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (14 / 2) ^ 2))
                     m_nds16 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (16 / 2) ^ 2))
                     m_nds18 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (18 / 2) ^ 2))
                     m_nds20 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (20 / 2) ^ 2))
                     m_nds25 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI * (25 / 2) ^ 2))

                     ' m_ld and m_ha must exist before the stud count below divides by m_ld.
                     Me.Get_Stud_ha_ld()
                     If AV.ErrorNr > 0 Then
                        m_ErrorCode = 1000
                        Exit Sub
                     End If

                     Select Case m_HDBArt
                        Case EnumDictionary.eHDBArt.HDB2er3er
                           ' m_ls 500 and m_ld 180 give 2.78 + 0.5, so 4 studs. The complete
                           ' element keeps that count up to 3 and otherwise counts by 0.75 ×
                           ' m_dm_crit: m_ls 700 and m_dm_crit 200 give (3.5 − 1) / 0.75 + 2 =
                           ' 5.33, so 6.
                           m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 1 / 2)
                        Case EnumDictionary.eHDBArt.HDBcomplete
                           If SellaVia.Math.MathPlus.RoundUp(m_ls / m_ld + 1 / 2) <= 3 Then
                              m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 1 / 2)
                              m_HDBcompleteAs2er3er = True
                           Else
                              m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)((m_ls / m_dm_crit - 1) / 0.75 + 2)
                           End If
                        ' Kinds not listed, LANLADEX_RISS_31 among them, keep m_nStud from before.
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                           m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)((m_ls / m_dm_crit - 1) / 0.75 + 2)
                     End Select
                     If m_nStud < 2 Then m_nStud = 2

                     Get_Is3Stud()
                     If m_Is3Stud Then m_nStud += 1

                     ' More than three studs cannot be treated as the short 2er/3er element any
                     ' more.
                     If m_nStud > 3 And m_HDBcompleteAs2er3er = True Then m_HDBcompleteAs2er3er = False

                     ' Too many studs, or a length above Maxls_n_x_dm × m_dm_crit, ends the run
                     ' with error 1020. For HDB2er3er within the length limit the user is asked;
                     ' NO clears the error and sets m_IsRepeated, but the run still stops with
                     ' IsOk False.
                     If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_dm_crit Then
                        m_ErrorCode = 1020
                        If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er And m_ls <= Maxls_n_x_dm * m_dm_crit AndAlso Not m_IsDataWritingBack Then
                           Dim vP As New ParameterRequest(Of Contracts.YesNoRequest)("LengthHDB2er3erGreaterN_x_dm", Nothing,
                                                                                     New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm))
                           OnRequesting(vP)
                           If vP.Answer = Contracts.YesNoRequest.NO Then
                              m_ErrorCode = 0
                              m_IsRepeated = True
                           End If
                        End If
                        IsOk = False
                        Exit Sub
                     End If
                     If Not m_Is3Stud Then
                        Select Case m_HDBArt
                           Case EnumDictionary.eHDBArt.HDB2er3er
                              ' Existing rail length: (m_nStud − 0.5) × m_ld for short elements,
                              ' so 4 studs at 180 give 630; otherwise ((m_nStud − 2) × 0.75 + 1) ×
                              ' m_dm_crit, so 6 studs at 200 give 800. With three studs, the extra
                              ' stud is not counted.
                              m_lsExisting = (1 / 2 + m_nStud - 1) * m_ld
                           Case EnumDictionary.eHDBArt.HDBcomplete
                              If m_HDBcompleteAs2er3er Then
                                 m_lsExisting = (1 / 2 + m_nStud - 1) * m_ld
                              Else
                                 m_lsExisting = ((m_nStud - 2) * 3 / 4 + 1) * m_dm_crit
                              End If
                           Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                              m_lsExisting = ((m_nStud - 2) * 3 / 4 + 1) * m_dm_crit
                        End Select
                     Else
                        Select Case m_HDBArt
                           Case EnumDictionary.eHDBArt.HDB2er3er
                              m_lsExisting = (1 / 2 + m_nStud - 2) * m_ld
                           Case EnumDictionary.eHDBArt.HDBcomplete
                              If m_HDBcompleteAs2er3er Then
                                 m_lsExisting = (1 / 2 + m_nStud - 2) * m_ld
                              Else
                                 m_lsExisting = ((m_nStud - 3) * 3 / 4 + 1) * m_dm_crit
                              End If
                           Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                              m_lsExisting = ((m_nStud - 3) * 3 / 4 + 1) * m_dm_crit
                        End Select
                     End If

                     ' m_anord is saved so that each repeated Get_Typ starts from the same
                     ' arrangement.
                     ZA = m_anord
                     ' Without StudrailPosition, no rails, names or VRd_sy are produced.
                     If StudrailPosition IsNot Nothing Then
                        If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                           If m_BondProof IsNot Nothing AndAlso Not m_BondProof.IntermediaRailsAllow Then
                              ' Prefabricated slabs whose bond proof forbids intermediate rails
                              ' allow 4 diagonals; all other slabs allow 2.
                              StudrailPosition.MaxDiagonalsCount = 4
                           Else
                              StudrailPosition.MaxDiagonalsCount = 2
                           End If
                        Else
                           StudrailPosition.MaxDiagonalsCount = 2
                        End If
                        ' The limits must be set before Create, which receives zulElemabst and the
                        ' rail length plus 50.
                        SetDistanceLimits()
                        StudrailPosition.Create(m_Combination, m_lsExisting + 50, zulElemabst)

                        Get_Typ()
                        ' If no diameter was found, it retries once with three-stud variants
                        ' allowed, starting from the saved arrangement.
                        If m_dA < 1 Then
                           m_ThreeStudC_accept = True
                           m_anord = ZA
                           Get_Typ()
                        End If
                        If m_Small_Interval And Elementteilung = 2 Then
                           ' Recount for the small-interval split layout: m_ls 700 and m_dm_crit
                           ' 200 give RoundUp(2.5) + 3 = 6 studs and a length of (1 + 3 × 0.5) ×
                           ' 200 = 500; after Get_Typ, one stud is removed unless m_Is3Stud is
                           ' set.
                           m_nStud = Math.Max(SellaVia.Math.MathPlus.RoundUp((m_ls - m_dm_crit) / (0.5 * m_dm_crit)) + 3, 3)
                           m_lsExisting = (1 + (m_nStud - 3) * 0.5) * m_dm_crit
                           m_anord = ZA
                           Get_Typ()
                           If Not m_Is3Stud Then m_nStud -= 1
                        End If

                        ' For prefabricated slabs, names are built first because the bond proof
                        ' reads the spacings m_l1 to m_l12 that they set; the strings are then
                        ' cleared and built again after the spacing checks.
                        If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                           Select Case m_HDBArt
                              Case EnumDictionary.eHDBArt.HDB2er3er
                                 Get_Typ_Name()
                              Case EnumDictionary.eHDBArt.HDBcomplete
                                 If m_HDBcompleteAs2er3er Then
                                    Get_Typ_Name()
                                 Else
                                    Get_Typ_Name_complete()
                                 End If
                              Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                 Get_Typ_Name_complete()
                           End Select

                           m_typ = String.Empty : m_typinnen = String.Empty : m_typaussen = String.Empty
                           ' The bond proof runs when a diameter was found or no studs are used;
                           ' any error it sets ends the run.
                           If m_dA <> 0 Or Not m_WithHDB Then BondProofCalculation()
                           If m_ErrorCode <> 0 Then
                              Exit Sub
                           End If

                        End If
                        ' Elementteilung 1 uses two bars per rail (π/2 × dA²) and Elementteilung 2
                        ' uses three (3π/4 × dA²). m_dA 14, fyd 434.8, 10 rails and m_nue 1.3 give
                        ' 307.9 × 434.8 × 10 / 1.3 ≈ 1029700.
                        If Elementteilung = 1 Then
                           m_VRd_sy = Math.PI / 2 * m_dA ^ 2 * m_fyd * m_Elementanzahl / m_nue
                           m_vorhAsC = Math.PI / 2 * m_dA ^ 2 * m_Elementanzahl
                        Else
                           m_VRd_sy = 3 * Math.PI / 4 * m_dA ^ 2 * m_fyd * m_Elementanzahl / m_nue
                           m_vorhAsC = 3 * Math.PI / 4 * m_dA ^ 2 * m_Elementanzahl
                        End If

                        ' Errors are checked in order: no diameter (40), inner spacing above
                        ' zulElemabst (50), then outer spacing (160). During write-back, 40 and 50
                        ' stay set and the run ends without a request.
                        If m_dA < 1 Then
                           m_ErrorCode = 40

                           If Not m_IsDataWritingBack Then
                              OnRequesting(New OkSimpleRequest("MoreCombinations"))
                              Return
                           End If
                        ElseIf Bemess.ElemabstD > zulElemabst Then

                           m_ErrorCode = 50
                           If Not m_IsDataWritingBack Then
                              OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                              Return
                           End If
                        Else
                           If Bemess.ElemabstDaus > zulElemabst_Aussen Then
                              m_ErrorCode = 160
                              If Not m_IsDataWritingBack Then
                                 Dim vP As New ParameterRequest(Of Contracts.YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge", Nothing,
                                                                                           New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                                                                                           New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen))

                                 OnRequesting(vP)

                                 ' NO accepts the spacing and clears the error; YES clears the
                                 ' results and ends with 160. During write-back, the outer-spacing
                                 ' error is dropped silently.
                                 If vP.Answer = Contracts.YesNoRequest.NO Then
                                    m_ErrorCode = 0
                                 Else
                                    Clear()
                                    m_ErrorCode = 160
                                    Exit Sub
                                 End If
                              Else
                                 m_ErrorCode = 0
                              End If
                           End If

                           If AV.IsSpecialHa(m_dA) Then
                              m_SK = True
                           End If

                           ' Final names are rebuilt here after the checks, also for prefabricated
                           ' slabs whose names were cleared above.
                           Select Case m_HDBArt
                              Case EnumDictionary.eHDBArt.HDB2er3er
                                 Get_Typ_Name()
                              Case EnumDictionary.eHDBArt.HDBcomplete
                                 If m_HDBcompleteAs2er3er Then
                                    Get_Typ_Name()
                                 Else
                                    Get_Typ_Name_complete()
                                 End If
                              Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                 Get_Typ_Name_complete()
                           End Select

                           ' Secondary elements are only used for accepted split layouts with more
                           ' than three studs: rectangular cases round up half the rails divided
                           ' by m_nSecCorner, so 8 rails and 2 give 2; circular cases use 1; case
                           ' 10 keeps the previous value.
                           If m_Accept_Secoundary And Elementteilung = 2 And m_nStud > 3 Then

                              Select Case m_Fall
                                 Case 1, 2, 3, 4, 8, 9
                                    m_nSecoundary = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_Elementanzahl * (1 / 2) / m_nSecCorner)
                                 Case 5
                                    m_nSecoundary = 1
                                 Case 6, 7
                                    m_nSecoundary = 1
                              End Select
                           Else
                              m_nSecoundary = 0
                           End If

                           Get_vorhua()
                        End If
                     End If
                  End If
               End If
            Else
               ' No check was exceeded: the concrete alone suffices, and no studs are sized.
               m_Is_As_necessary = False
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Erfls for the ec2 dynamic error box
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Protected Overrides Function Get_erfls_Dyn() As Boolean
      ' Always succeeds; this class adds no dynamic length check.
      Return True
   End Function

   ''' <summary>
   ''' Passes m_ucrit_fac × m_d to the perimeter display, using the full depth rather than
   ''' m_dm_crit; with the default factor, m_d 220 gives 2 × 220 = 440.
   ''' </summary>
   Public Overrides Sub Refresh()
      If PerimeterCalculation IsNot Nothing Then _
         PerimeterCalculation.SetUcritPerimeter(m_ucrit_fac * m_d)
   End Sub

   ''' <summary>
   ''' Raises a yes/no request naming the load increase; the answer is not read here. Blade columns
   ''' use 40 by default; cases 1, 5 and 10 use 50 or 35 depending on whether both sides are blades,
   ''' and cases 2, 3 and 9 use 50. Otherwise GetLoadIncrease supplies the factor.
   ''' </summary>
   Public Overrides Sub BladeColumnRequest()
      If m_aIsBladeColumn Or m_bIsBladeColumn Then
         Dim lIncreaseFac As Double = 40
         Select Case m_Fall
            Case 1, 5, 10
               If m_aIsBladeColumn And m_bIsBladeColumn Then
                  lIncreaseFac = 50
               Else
                  lIncreaseFac = 35
               End If
            Case 2, 3, 9
               lIncreaseFac = 50
         End Select
         Dim vOpt = New ParameterRequest(Of Contracts.YesNoRequest)("ContinuousPerimeterIsNotPossible")
         vOpt.Params.Add("LoadIncreaseFactor", lIncreaseFac)
         OnRequesting(vOpt)
      Else
         Dim lIncreaseFac As Double = GetLoadIncrease(m_Fall)
         Dim vOpt = New ParameterRequest(Of Contracts.YesNoRequest)("ContinuousPerimeterIsPossible")
         vOpt.Params.Add("LoadIncreaseFactor", lIncreaseFac)
         OnRequesting(vOpt)
      End If

   End Sub

   ''' <summary>
   ''' Bond proof for precast slabs. With m_WithHDB False it writes m_BondProof.BoundProofType,
   ''' and the result handling reads that property; without m_BondProof nothing is proved. m_dui
   ''' is saved on entry and put back at the end because the perimeter calls in between overwrite it.
   ''' </summary>
   Protected Sub BondProofCalculation()
      If m_BondProof Is Nothing Then Return
      Dim dui_save As Double = m_dui

      ' Edge and corner cases need at least 1.1 × m_VEd: m_VEd 500 and beta 1.05 give 525, which
      ' is raised to 550. Cases 1 and 5 keep m_VEd_BetaFak.
      m_VEd_BetaFak_BondProof = m_VEd_BetaFak
      Select Case m_Fall
         Case 2, 3, 6, 9
            If m_VEd_BetaFak_BondProof < m_VEd * 1.1 Then m_VEd_BetaFak_BondProof = m_VEd * 1.1
         Case 4, 7, 8
            If m_VEd_BetaFak_BondProof < m_VEd * 1.1 Then m_VEd_BetaFak_BondProof = m_VEd * 1.1

      End Select

      ' lsGrederger is the distance up to which bond reinforcement is needed; it bounds the
      ' sections built below.
      Dim lsGrederger As Double = GetLengthWithBondProofReinforcement()
      If Not m_WithHDB Then
         m_BondProof.BoundProofType = Project.EBondProofTypes.LatticeGridersOnly
      End If

      ' Long rails are checked section by section along the studs; short rails fall back to two
      ' default sections.
      If m_lsExisting > 1.5 * m_d Then
         'Read lec Position
         '----------------------------------------
         Dim lueArr() As Double = {m_l1, m_l2, m_l3, m_l4, m_l5, m_l6, m_l7, m_l8, m_l9, m_l10, m_l11, m_l12}
         ' Finds the stud whose running distance is nearest to m_d, counting from one. Spacings
         ' 70, 65, 65 and 100 with m_d 220 give running distances 70, 135, 200 and 300, so stud 3
         ' at 200 is chosen.
         Dim iStud As Integer = 1
         Dim lue As Double = lueArr(0)
         Dim m As Double = m_d - lueArr(0)
         For i = 1 To lueArr.GetUpperBound(0)
            lue += lueArr(i)
            Dim m_neu As Double = Math.Abs(m_d - lue)
            If m_neu < m Then
               iStud = i + 1
               m = m_neu
            End If
         Next

         Dim la As Double
         ' Builds one section per stud from iStud on, with width la equal to the mean of the
         ' adjacent spacings (the last uses its own spacing). The first section at or past
         ' lsGrederger is placed at lsGrederger instead. The loop repeats until HDBBondProofOk
         ' accepts, which may have changed m_dA or the rail count, or until a section sets IsOk
         ' False.
         Do
            Dim AccelerationLimitReached As Boolean = False
            m_BondProofValuesList.Clear()
            lue = 0
            For i = 0 To iStud - 2
               lue += lueArr(i)
            Next

            For i = iStud - 1 To m_nStud - 1
               lue += lueArr(i)

               If i < m_nStud - 1 Then
                  la = (lueArr(i) + lueArr(i + 1)) / 2
               Else
                  la = lueArr(i)
               End If

               If lsGrederger <= lue And Not AccelerationLimitReached Then
                  m_BondProofValuesList.Add(GetBondProofValues(True, lsGrederger, la))
                  AccelerationLimitReached = True
               Else
                  m_BondProofValuesList.Add(GetBondProofValues(True, lue, la))
               End If

            Next

            ' One spacing beyond the last stud gives a section without studs if bond reinforcement
            ' is still needed there; a section at lsGrederger is added if none was.
            lue += la

            If lue < lsGrederger Then
               m_BondProofValuesList.Add(GetBondProofValues(False, lue, la))
            End If

            If Not AccelerationLimitReached Then
               m_BondProofValuesList.Add(GetBondProofValues(False, lsGrederger, la))
               AccelerationLimitReached = True
            End If

         Loop Until HDBBondProofOk() Or Not IsOk

      Else
         'Default Bond Proof values
         'Zwei verlegte Bügel
         '------------------------------------------------------------
         If lsGrederger > 1.5 * m_d Then
            ' Default sections of width 0.75 × m_d: one at 1.5 × m_d when bond reinforcement
            ' reaches past it, and one at lsGrederger.
            m_BondProofValuesList.Add(GetBondProofValues(False, 1.5 * m_d, 0.75 * m_d))
         End If
         m_BondProofValuesList.Add(GetBondProofValues(False, lsGrederger, 0.75 * m_d))
      End If

      ' Failures are reported by error code; 210 and 230 also discard the chosen rail positions.
      If Not IsOk Then
         m_BoundProofIsSuccess = False
         Select Case m_ErrorCode
            Case 210
               m_StudrailPositions = Nothing
               Dim vOkRequest = New ParameterRequest(Of Contracts.OkRequest)("BondProofLatticeGriderDistanceToSmall")
               If m_BondProof.BoundProofType = Project.EBondProofTypes.LatticeGridersOnly And m_WithHDB Then
                  ' showHDBInfo is 1 only for lattice-girder-only proofs while m_WithHDB is set.
                  vOkRequest.Params.Add("showHDBInfo", 1.0)
               Else
                  vOkRequest.Params.Add("showHDBInfo", 0.0)
               End If
               If Not m_IsDataWritingBack Then _
                  OnRequesting(vOkRequest)
            Case 230
               m_StudrailPositions = Nothing
               Dim vOkRequest = New ParameterRequest(Of Contracts.OkRequest)("BondProofLatticeGriderVEdGreaterVRdmax")
               vOkRequest.Params.Add("Product", 0.0)
               vOkRequest.Params.Add("SurfaceRoughness", CInt(SurfaceRoughness))
               If Not IsDataWritingBack Then _
                  OnRequesting(vOkRequest)
            Case Else
               Dim vOkRequest = New ParameterRequest(Of Contracts.OkRequest)("BondProofFailed")
               If Not m_IsDataWritingBack Then _
                  OnRequesting(vOkRequest)

         End Select

      ElseIf m_BondProofValuesList.Count > 0 Then
         Dim bListe As Contracts.IBondProofValues

         ' The last section's lu is passed as uGTS; uGTSi is m_l for proofs without lattice
         ' girders and 0.625 × m_d otherwise.
         bListe = m_BondProofValuesList(Math.Max(0, m_BondProofValuesList.Count - 1))
         If PerimeterCalculation IsNot Nothing Then
            PerimeterCalculationSetUiPerimeter("uGTS", bListe.lu.Value(SellaVia.Measurement.Linear.mm))
            If m_BondProof.BoundProofType = Project.EBondProofTypes.HdbWithoutLatticeGriders Then
               PerimeterCalculationSetUiPerimeter("uGTSi", m_l)
            Else
               PerimeterCalculationSetUiPerimeter("uGTSi", 0.625 * m_d)
            End If
         End If
      End If

      m_dui = dui_save
   End Sub

   ''' <summary>
   ''' Only acts for HdbWithoutLatticeGriders when the first section still needs extra stud
   ''' resistance. It then either raises the diameter or adds rails and returns False so that
   ''' BondProofCalculation recomputes, or, for special and safe arrangements, sets error 220 and
   ''' IsOk False. Returns True when nothing is needed.
   ''' </summary>
   Private Function HDBBondProofOk() As Boolean

      If m_BondProof.BoundProofType = Project.EBondProofTypes.HdbWithoutLatticeGriders AndAlso (m_BondProofValuesList.Count > 0 And
               m_BondProofValuesList.Item(0).req_ExtravRd_sy_HDB.Value(SellaVia.Measurement.Distributedload.N_mm2) > 0.0001) Then
         Dim lLastBondProofValues = m_BondProofValuesList.Item(0)
         Dim lDiameter As Double
         Dim lSelect As Boolean = True
         ' Up to 20, the required diameter is stepped up to the next selected one, ending at 20. A
         ' required 11 maps to 12; if 12 is not selected, the next pass tries 14, then 16.
         If lLastBondProofValues.req_HDBDiameter.Value(SellaVia.Measurement.Linear.mm) <= 20.001 Then
            Dim lReqDiameter As Double = lLastBondProofValues.req_HDBDiameter.Value(SellaVia.Measurement.Linear.mm)
            Do
               If Not lSelect Then
                  lReqDiameter = CInt(Math.Round(lDiameter + 2, 0))
               End If
               Select Case lReqDiameter
                  Case Is <= 10.001
                     lDiameter = 10
                     lSelect = m_select10
                  Case Is <= 12.001
                     lDiameter = 12
                     lSelect = m_select12
                  Case Is <= 14.001
                     lDiameter = 14.001
                     lSelect = m_select14
                  Case Is <= 16.001
                     lDiameter = 16
                     lSelect = m_select16
                  Case Is <= 18.001
                     lDiameter = 18
                     lSelect = m_select18
                  Case Is <= 20.001
                     lDiameter = 20
                     lSelect = m_select20
               End Select
            Loop Until lSelect Or Math.Abs(lDiameter - 20) < 0.001

            ' Compares the area with the candidate diameter at the current rail count against the
            ' area with the current diameter plus the extra rails; the larger diameter is taken
            ' when it needs less area or when the arrangement is special or safe.
            Dim lExistingHDBArea = (m_Elementanzahl * m_nStud) * Math.PI / 4 * lDiameter ^ 2
            Dim lNewHDBArea = ((m_Elementanzahl + lLastBondProofValues.req_ExtraHDBAnchorCount) * m_nStud) * Math.PI / 4 * m_dA ^ 2
            If lSelect And (lExistingHDBArea < lNewHDBArea Or m_IsSpecialArrangement Or m_IsSafeArrangement) Then
               m_dA = lDiameter
            ElseIf Not m_IsSpecialArrangement And Not m_IsSafeArrangement Then

               ' Otherwise rails are added, and the positions are rebuilt and filtered anew.
               StudrailPosition.Create(m_Elementanzahl + lLastBondProofValues.req_ExtraHDBAnchorCount, m_lsExisting + 50, zulElemabst)
               m_Elementanzahl += lLastBondProofValues.req_ExtraHDBAnchorCount

               SetNewStudrailPositions()
            Else
               m_ErrorCode = 220

               IsOk = False
            End If

         Else
            ' Above 20, only more rails can help.
            If Not m_IsSpecialArrangement And Not m_IsSafeArrangement Then
               StudrailPosition.Create(m_Elementanzahl + lLastBondProofValues.req_ExtraHDBAnchorCount, m_lsExisting + 50, zulElemabst)
               m_Elementanzahl += lLastBondProofValues.req_ExtraHDBAnchorCount
               SetNewStudrailPositions()
            Else
               m_ErrorCode = 220

               IsOk = False
            End If
         End If
         Return False

      End If
      Return True
   End Function

   ''' <summary>
   ''' Picks the first rail layout with exactly m_Elementanzahl rails whose tangential spacings stay
   ''' within the limits, measured at lDistance inside and at the rail end outside; the last
   ''' candidate may exceed the outer limit. Layouts whose names contain a StudrailPositionsFilter
   ''' entry are skipped unless that leaves none. If none fits, m_StudrailPositions stays Nothing.
   ''' </summary>
   Private Sub SetNewStudrailPositions()
      Dim lDistance As Double
      Select Case HDBArt
         Case EnumDictionary.eHDBArt.HDB2er3er
            ' The inner spacing is measured at 1.5 × m_ld for short elements and at m_d for long
            ' ones; complete elements switch at 1.13 × m_d.
            lDistance = 1.5 * m_ld
         Case EnumDictionary.eHDBArt.HDBcomplete
            If m_lsExisting < 1.13 * m_d Then
               lDistance = 1.5 * m_ld
            Else
               lDistance = m_d
            End If
         Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
            lDistance = m_d
      End Select
      m_StudrailPositions = Nothing
      Dim lStudrailPositions = (From p In StudrailPosition.ListOfStudrailPositions Where (Not (From f In StudrailPositionsFilter Where p.Name.IndexOf(f) > -1).Any)).ToList

      If lStudrailPositions.Count = 0 Then
         lStudrailPositions = StudrailPosition.ListOfStudrailPositions
      End If
      For ii As Integer = 0 To lStudrailPositions.Count - 1
         Dim lPosItion = lStudrailPositions(ii)

         If lPosItion.PositionList.Count = m_Elementanzahl Then
            Bemess.ElemabstD = StudrailPosition.GetMaxTangentialDistance(lPosItion, lDistance)
            Bemess.ElemabstDaus = StudrailPosition.GetMaxTangentialDistance(lPosItion, m_lsExisting)
            If Not Bemess.ElemabstD > zulElemabst AndAlso
               Not (Bemess.ElemabstDaus > zulElemabst_Aussen And Not ii = lStudrailPositions.Count - 1) Then
               m_StudrailPositions = lPosItion
               Exit For
            End If
         End If
      Next
   End Sub

   ''' <summary>
   ''' Finds the distance where the bond stress falls to the resistance: limit1 is the Get_u value
   ''' at which load / (perimeter × d_prime) equals lfctk + lVRd_sy. The upper bound doubles until
   ''' Get_u reaches it, then bisection narrows the interval to 0.001; with a deductible load,
   ''' limit1 is recomputed at each midpoint after subtracting GetAcritBondProof × load. Returns −1
   ''' without a bond proof.
   ''' </summary>
   Private Function GetLengthWithBondProofReinforcement() As Double
      If m_BondProof Is Nothing Then Return -1
      Dim lfctk As Double = Pririra.Contracts.Factories.ValueFactoty.c(SurfaceRoughness) * m_alpha_ct * m_fctk_005 / 1.5
      Dim lVRd_sy As Double = 0
      lVRd_sy = detV_Rdj_sy(m_BondProof.LatticeGriderServiceability)
      ' m_d 220 and m_cu 25 give Min(198, 220 − 25 − 25) = 170.
      Dim d_prime As Double = Math.Min(0.9 * m_d, m_d - m_cu - Math.Min(m_cu, 30))

      Dim limit1 As Double = m_VEd_BetaFak_BondProof / ((lfctk + lVRd_sy) * d_prime)

      Dim lower As Double = 0
      Dim upper As Double = m_d * limit1 / Get_u(m_d)
      Do Until Get_u(upper) >= limit1
         upper = upper * 2
      Loop
      Dim lTo As Double = (upper - lower) / 2 + lower
      Dim vEdTo As Double
      Dim DeductibleLoad As Double = m_BondProof.DeductibleLoad(SellaVia.Measurement.Distributedload.N_mm2)
      Do While Math.Abs(upper - lower) > 0.001
         If DeductibleLoad > 0.0001 Then
            limit1 = (m_VEd_BetaFak_BondProof - GetAcritBondProof(lTo) * DeductibleLoad) / ((lfctk + lVRd_sy) * d_prime)
         End If
         vEdTo = Get_u(lTo)
         If limit1 < vEdTo Then
            upper = lTo
            lTo -= (lTo - lower) / 2
         Else
            lower = lTo
            lTo += (upper - lTo) / 2
         End If
      Loop

      ' Rounded up to 2 decimals, so the length is never below the bisection result.
      Return SellaVia.Math.MathPlus.RoundUp(lTo, 2)
   End Function

   ''' <summary>
   ''' Lattice girder resistance. For calculated girders, two expressions are formed per type and
   ''' the smaller is divided by r in m; other types give 0. Uncalculated girders return their
   ''' stored vRdsy.
   ''' </summary>
   Private Function detV_Rdj_sy(ZT As SOLRITO.Contracts.ILatticeGrider) As Double

      If ZT.IsCalculated Then
         Dim mue_k As Double = Pririra.Contracts.Factories.ValueFactoty.mue(SurfaceRoughness)
         Dim sa1U1, sa1U2 As Double
         sa1U1 = 0
         sa1U2 = 0
         With ZT
            Select Case ZT.LatticeGriderType
               Case Contracts.ELatticeGriderType.ZT
                  sa1U1 = Math.PI / 2 * .ds(SellaVia.Measurement.Linear.mm) ^ 2 * .fyk(SellaVia.Measurement.Distributedload.N_mm2) / m_GAMMA_S *
                     (1.2 * mue_k * Math.Sin(.Alfa(SellaVia.Measurement.Degree.RAD)) + Math.Cos(.Alfa(SellaVia.Measurement.Degree.RAD))) / (1000 * .b(SellaVia.Measurement.Linear.mm))
                  ' Type ZT adds the sine twice; type Z uses 1 + sine.
                  sa1U2 = Math.PI / 2 * (Math.Sin(.Alfa(SellaVia.Measurement.Degree.RAD)) + Math.Sin(.Alfa(SellaVia.Measurement.Degree.RAD))) * .ds(SellaVia.Measurement.Linear.mm) ^ 2 *
                           .fyk(SellaVia.Measurement.Distributedload.N_mm2) / m_GAMMA_S * (1.2 * mue_k) / (1000 * .b(SellaVia.Measurement.Linear.mm))

               Case Contracts.ELatticeGriderType.Z
                  sa1U1 = Math.PI / 2 * .ds(SellaVia.Measurement.Linear.mm) ^ 2 * .fyk(SellaVia.Measurement.Distributedload.N_mm2) / m_GAMMA_S *
                           (1.2 * mue_k * Math.Sin(.Alfa(SellaVia.Measurement.Degree.RAD)) + Math.Cos(.Alfa(SellaVia.Measurement.Degree.RAD)) + 1.2 * mue_k) / (1000 * .b(SellaVia.Measurement.Linear.mm))
                  sa1U2 = Math.PI / 2 * (1 + Math.Sin(.Alfa(SellaVia.Measurement.Degree.RAD))) * .ds(SellaVia.Measurement.Linear.mm) ^ 2 *
                           .fyk(SellaVia.Measurement.Distributedload.N_mm2) / m_GAMMA_S * (1.2 * mue_k) / (1000 * .b(SellaVia.Measurement.Linear.mm))
            End Select
         End With

         Return Math.Min(sa1U1, sa1U2) / (ZT.r(SellaVia.Measurement.Linear.m))
      Else
         Return ZT.vRdsy(SellaVia.Measurement.Distributedload.N_mm2)
      End If
   End Function

   ''' <summary>
   ''' Shorthand for a section with studs.
   ''' </summary>
   Private Function GetBondProofValues(ByVal lu As Double, ByVal la As Double) As BondProofValues
      Return GetBondProofValues(True, lu, la)
   End Function

   ''' <summary>
   ''' Builds one section at distance lu with width la: the perimeter as the mean of the inner and
   ''' outer edges, the band area, and shear stresses at both edges and the middle with the
   ''' deductible load removed. It compares the excess over concrete and lattice resistance with the
   ''' stud share for each proof type, and sets IsOk False with 210 or 230 while still returning the
   ''' values.
   ''' </summary>
   Private Function GetBondProofValues(ByVal isAnker As Boolean, ByVal lu As Double, ByVal la As Double) As BondProofValues
      If m_BondProof Is Nothing Then Return Nothing
      Dim deductibleLoad As Double = m_BondProof.DeductibleLoad(SellaVia.Measurement.Distributedload.N_mm2)
      Dim vui, vui_i, vui_a As Double
      ' For example, lu 300 and la 100 evaluate the perimeter at 250 and 350.
      vui_i = Get_u(lu - la / 2)
      vui_a = Get_u(lu + la / 2)
      vui = (vui_i + vui_a) / 2
      Dim AcPrime As Double = GetAcrit_Au(lu - la / 2, lu + la / 2)
      Dim dprime As Double
      Dim ratioInnerAndVequeze As Integer
      If m_BondProof.BoundProofType = Project.EBondProofTypes.HdbWithoutLatticeGriders Then
         ' Without lattice girders, dprime is 0.9 × m_d; otherwise the same cover rule as in
         ' GetLengthWithBondProofReinforcement applies.
         dprime = 0.9 * m_d
      Else
         dprime = Math.Min(0.9 * m_d, m_d - m_cu - Math.Min(m_cu, 30))
      End If
      ' Allowed ratio from the serviceability girder: r 0.2 m gives Fix((100 − 50) / 10) = 5.
      ratioInnerAndVequeze = CInt(Fix((100 - (1 / m_BondProof.LatticeGriderServiceability.r(SellaVia.Measurement.Linear.m) * 10)) / 10))

      Dim vEdPrime_i As Double = 1.0 * (m_VEd_BetaFak_BondProof - GetAcritBondProof(lu - la / 2) * deductibleLoad) / (vui_i * dprime)
      Dim vEdPrime_a As Double = 1.0 * (m_VEd_BetaFak_BondProof - GetAcritBondProof(lu + la / 2) * deductibleLoad) / (vui_a * dprime)
      Dim vEdPrime As Double = 1.0 * (m_VEd_BetaFak_BondProof - GetAcritBondProof(lu) * deductibleLoad) / (vui * dprime)

      Dim lc As Double = Pririra.Contracts.Factories.ValueFactoty.c(SurfaceRoughness)
      Dim muek As Double = Pririra.Contracts.Factories.ValueFactoty.mue(SurfaceRoughness)
      Dim nuek As Double = Pririra.Contracts.Factories.ValueFactoty.nue(SurfaceRoughness)
      Dim vRd_ct_prime As Double = lc * m_alpha_ct * m_fctk_005 / 1.5
      Dim VRd_max_prime As Double = 0.5 * nuek * m_fcd
      Dim erf_asw_pro_uGTS As Double = 0
      Dim fywd As Double
      ' Steel design strength is 420 / m_GAMMA_S for diameters below 20 with m_ha up to 295, and
      ' 500 / m_GAMMA_S otherwise.
      If m_dA < 20 Then
         If m_ha > 295 Then
            fywd = 500 / m_GAMMA_S
         Else
            fywd = 420 / m_GAMMA_S
         End If
      Else
         fywd = 500 / m_GAMMA_S
      End If

      If isAnker Then
         ' Stud share per perimeter length for all rails in the section; it is zero for sections
         ' without studs.
         Dim erf_asw_pro_uGTS_Anker As Double = (Math.PI / 4 * m_dA ^ 2) * fywd * 1.2 * muek / (vui * la)
         erf_asw_pro_uGTS = m_Elementanzahl * erf_asw_pro_uGTS_Anker
      Else
         erf_asw_pro_uGTS = 0
      End If

      Dim VRd_sy_prime_Anker As Double = detV_Rdj_sy(m_BondProof.LatticeGriderServiceability)
      Dim VRd_sy_prime_Anker_a As Double = detV_Rdj_sy(m_BondProof.LatticeGriderAgainstShear)
      Dim vEd_sy_i As Double = 0
      Dim vEd_sy_i_a As Double = 0
      Dim vEd_sy_a As Double = 0
      Dim vEd_sy_a_a As Double = 0
      Dim erf_sy As Integer = 0
      Dim erf_sy_a As Integer = 0
      Dim lUpperRand As Integer
      Select Case m_BondProof.BoundProofType

         Case Project.EBondProofTypes.LatticeGridersOnly
            erf_asw_pro_uGTS = 0
            ' Lattice only: the excess over concrete and lattice resistance gives vEd_sy_i_a =
            ' VRd_sy_prime_Anker_a / excess × 1000, capped by m_h: above 600 the cap is m_h, from
            ' 375 it is 750, and below that it is 2 × m_h.
            vEd_sy_i = Math.Max(0, vEdPrime - vRd_ct_prime - VRd_sy_prime_Anker)
            If vEd_sy_i > 0.001 Then
               vEd_sy_i_a = VRd_sy_prime_Anker_a / vEd_sy_i * 1000
               Select Case m_h
                  Case Is > 600
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, m_h)
                  Case Is >= 375
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, 750)
                  Case Else
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, 2 * m_h)
               End Select
            End If
         Case Project.EBondProofTypes.HdbOptionalLatticeGriders
            ' Optional girders also subtract the stud share before forming the excess.
            vEd_sy_i = Math.Max(0, vEdPrime - vRd_ct_prime - VRd_sy_prime_Anker - erf_asw_pro_uGTS)
            If vEd_sy_i > 0.001 Then
               vEd_sy_i_a = VRd_sy_prime_Anker_a / vEd_sy_i * 1000
               Select Case m_h
                  Case Is > 600
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, m_h)
                  Case Is >= 375
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, 750)
                  Case Else
                     vEd_sy_i_a = Math.Min(vEd_sy_i_a, 2 * m_h)
               End Select
            End If
         Case Project.EBondProofTypes.HdbWithoutLatticeGriders
            If isAnker Then
               ' Stud sections without girders: the excess remaining after the stud share gives a
               ' required diameter erf_sy_a from the square root and the number of extra rails
               ' erf_sy at the current diameter.
               vEd_sy_a = Math.Max(0, vEdPrime - vRd_ct_prime - VRd_sy_prime_Anker)
               vEd_sy_a_a = Math.Max(0, vEd_sy_a - erf_asw_pro_uGTS)
               If vEd_sy_a_a > 0.001 Then
                  erf_sy_a = SellaVia.Math.MathPlus.RoundUp(Of Integer)(Math.Sqrt(vEd_sy_a / (m_Elementanzahl * Math.PI / 4 * fywd * 1.2 * muek / (vui * la))))
                  ' Above 18 at strength 420, the diameter is recomputed with 500 and set to at
                  ' least 19.
                  If erf_sy_a > 18 AndAlso Math.Abs(fywd - (420 / m_GAMMA_S)) < 0.01 Then
                     Dim erf_sy_arnd As Integer = SellaVia.Math.MathPlus.RoundUp(Of Integer)(Math.Sqrt(vEd_sy_a / (m_Elementanzahl * Math.PI / 4 * (500 / m_GAMMA_S) * 1.2 * muek / (vui * la))))
                     erf_sy_a = Math.Max(19, erf_sy_arnd)
                  End If
                  erf_sy = SellaVia.Math.MathPlus.RoundUp(Of Integer)(vEd_sy_a / (Math.PI / 4 * m_dA ^ 2 * fywd * 1.2 * muek / (vui * la))) - m_Elementanzahl
               End If
            Else
               ' Sections without studs are handled like lattice only.
               erf_asw_pro_uGTS = 0
               vEd_sy_i = Math.Max(0, vEdPrime - vRd_ct_prime - VRd_sy_prime_Anker)
               If vEd_sy_i > 0.001 Then
                  vEd_sy_i_a = VRd_sy_prime_Anker_a / vEd_sy_i * 1000
                  Select Case m_h
                     Case Is > 600
                        vEd_sy_i_a = Math.Min(vEd_sy_i_a, m_h)
                     Case Is >= 375
                        vEd_sy_i_a = Math.Min(vEd_sy_i_a, 750)
                     Case Else
                        vEd_sy_i_a = Math.Min(vEd_sy_i_a, 2 * m_h)
                  End Select
               End If
            End If
      End Select

      ' lUpperRand rounds 1000 / vEd_sy_i_a up; 250 gives 4, which is allowed when the ratio is 5.
      If vEd_sy_i_a <> 0 Then
         lUpperRand = SellaVia.Math.MathPlus.RoundUp(1000 / vEd_sy_i_a)
      Else
         lUpperRand = 0
      End If

      If lUpperRand > ratioInnerAndVequeze Then
         IsOk = False
         m_ErrorCode = 210

      End If
      ' Error 230 is set when the middle stress exceeds VRd_max_prime = 0.5 × nue × m_fcd by more
      ' than 0.1 percent; 230 overrides 210 when both occur.
      If vEdPrime / VRd_max_prime > 1.001 Then
         IsOk = False
         m_ErrorCode = 230
      End If
      Return New BondProofValues(lu, la, vui, vui_i, vui_a, AcPrime, vEdPrime_i, vEdPrime, vEdPrime_a, VRd_max_prime,
                                 vRd_ct_prime, erf_asw_pro_uGTS, VRd_sy_prime_Anker, VRd_sy_prime_Anker_a, vEd_sy_i,
                                 vEd_sy_i_a, vEd_sy_a_a, erf_sy, erf_sy_a, dprime)

   End Function

End Class
