''' <summary>
''' Holds the input values of one slab and builds from them the corner polygon of the region around
''' a support. Modify derives m_hm5 from hm and the selected norm, resizes Punkt to four or six
''' corners and places them around the origin. The placement depends on the Fall string, the support
''' sizes B and D, the edge distances rx and ry, and the edge flags read from the four-character
''' Rand string. P, P_Count and the MinX, MinY, maxX and MaxY scans read those corners, so Modify
''' must run before they are used. The remaining members store slab data, map enum values to display
''' names, and hold per-norm allow flags and default edge patterns.
''' </summary>
Public Class clsSOLRITO_Platte
    Private mNorm As EnumDictionary.eNorm
    ''' <summary>
    ''' Art der Decke (Slab)
    ''' </summary>
    Private mArt As EnumDictionary.eSlabTyp
    Private md0 As Double
    Private mhm As Double ' 28cm
    Private mdm_y As Double
    Private mMue As Double
    Private mMue_y As Double
    Private mCo As Double
    Private mCu As Double
    Private mBeton As String
    ''' <summary>
    ''' Berücksichtigung der Eigengewichtsanteile
    ''' </summary>
    Private mBewGest As Boolean
    ''' <summary>
    ''' Bodenpressung unter der Platte in kN/m²
    ''' für die Abminderung des durchstanzens
    ''' </summary>
    Private mBodenpressung As Double
    Private mLiveLoad As Double
    Private mK_Beiwert As EnumDictionary.eK_Beiwert
    ''' <summary>
    ''' Set only by the k_Beiwert setter, from the value md0 has at that moment; it stays 0 until
    ''' k_Beiwert is assigned.
    ''' </summary>
    Private mK0 As Double
    Private m_hm5 As Double
    ''' <summary>
    ''' Corner array indexed from 1; slot 0 never receives a point.
    ''' </summary>
    Private Punkt() As clsPoint
    ''' <summary>
    ''' Four-character edge pattern read by the Rand_ properties and, through them, by Modify, so it
    ''' must be set before Modify is called.
    ''' </summary>
    Public Rand As String
    Private m_serviceContainer As SOLRITO.Contracts.IApplicationService
    Private m_calculationKernelService As CalculationKernelServices

    Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, _
                   ByVal calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
        ' After this line P_Count is 0, and the Min/Max properties fail on Punkt(1) until Modify
        ' has built corners.
        ReDim Punkt(0)
        ' With this default, Modify gets m_hm5 = 140 or 168, depending on the norm.
        mhm = 28
        ' No position holds "X", so all four Rand_ flags read False.
        Rand = "----"
        mNorm = EnumDictionary.eNorm.ZUL
        Set_Margin_Default()
        ' mNormAllow is a field initialiser and already exists when this body runs; only indexes 1
        ' to 18 are set here, and index 0 keeps False.
        mNormAllow(1) = True
        mNormAllow(2) = True
        mNormAllow(3) = False
        mNormAllow(4) = False
        mNormAllow(5) = True
        mNormAllow(6) = False
        mNormAllow(7) = True
        mNormAllow(8) = True
        mNormAllow(9) = True
        mNormAllow(10) = True
        mNormAllow(11) = True
        mNormAllow(12) = True
        mNormAllow(13) = True
        mNormAllow(14) = True
        mNormAllow(15) = True
        mNormAllow(16) = True
        mNormAllow(17) = False
        mNormAllow(18) = True
    End Sub

#Region "Property Normen"
    ''' <summary>
    ''' Holds the value last computed by Modify; later changes to hm or norm are not reflected until
    ''' Modify runs again.
    ''' </summary>
    Public ReadOnly Property hm5() As Double
        Get
            Return m_hm5
        End Get
    End Property
    ''' <summary>
    ''' Read by Modify to choose the hm5 factor; changing it does not move corners that already
    ''' exist.
    ''' </summary>
    Public Property norm() As EnumDictionary.eNorm
        Get
            Return mNorm
        End Get
        Set(ByVal Value As EnumDictionary.eNorm)
            mNorm = Value
        End Set
    End Property
#End Region
    Public Property Art() As EnumDictionary.eSlabTyp
        Get
            Return mArt
        End Get
        Set(ByVal Value As EnumDictionary.eSlabTyp)
            mArt = Value
        End Set
    End Property
    ''' <summary>
    ''' Depends only on the argument, not on mArt; any other value yields the placeholder text.
    ''' </summary>
    Public ReadOnly Property SlabTypString(ByVal typ As EnumDictionary.eSlabTyp) As String
        Get
            Select Case typ
                Case EnumDictionary.eSlabTyp.CastInSituSlab : Return "Ortbetondecke"
                Case EnumDictionary.eSlabTyp.PrefabricatedSlab : Return "Fertigteildecke"
                Case EnumDictionary.eSlabTyp.BottomPlate : Return "Bodenplatte"
                Case Else : Return "unbekannt!?"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The k_Beiwert setter reads this value when it is assigned, so d0 must be set first; a later
    ''' change of d0 leaves mK0 unchanged.
    ''' </summary>
    Public Property d0() As Double
        Get
            Return md0
        End Get
        Set(ByVal Value As Double)
            md0 = Value
        End Set
    End Property
    ''' <summary>
    ''' Modify multiplies this by 5 or 6 to get m_hm5.
    ''' </summary>
    Public Property hm() As Double
        Get
            Return mhm
        End Get
        Set(ByVal Value As Double)
            mhm = Value
        End Set
    End Property
    Public Property dm_y() As Double
        Get
            Return mdm_y
        End Get
        Set(ByVal Value As Double)
            mdm_y = Value
        End Set
    End Property
    Public Property mue() As Double
        Get
            Return mMue
        End Get
        Set(ByVal Value As Double)
            mMue = Value
        End Set
    End Property
    Public Property mue_y() As Double
        Get
            Return mMue_y
        End Get
        Set(ByVal Value As Double)
            mMue_y = Value
        End Set
    End Property
    Public Property co() As Double
        Get
            Return mCo
        End Get
        Set(ByVal Value As Double)
            mCo = Value
        End Set
    End Property
    Public Property cu() As Double
        Get
            Return mCu
        End Get
        Set(ByVal Value As Double)
            mCu = Value
        End Set
    End Property
    Public Property beton() As String
        Get
            Return mBeton
        End Get
        Set(ByVal Value As String)
            mBeton = Value
        End Set
    End Property
    Public Property BewGest() As Boolean
        Get
            Return mBewGest
        End Get
        Set(ByVal Value As Boolean)
            mBewGest = Value
        End Set
    End Property
    ''' <summary>
    ''' Bodenpressung unter der Platte in kN/m²
    ''' </summary>
    Public Property bodenpressung() As Double
        Get
            Return mBodenpressung
        End Get
        Set(ByVal Value As Double)
            mBodenpressung = Value
        End Set
    End Property
    Public Property LiveLoad() As Double
        Get
            Return mLiveLoad
        End Get
        Set(ByVal Value As Double)
            mLiveLoad = Value
        End Set
    End Property
    Public Property k_Beiwert() As EnumDictionary.eK_Beiwert
        Get
            Return mK_Beiwert
        End Get
        Set(ByVal Value As EnumDictionary.eK_Beiwert)
            mK_Beiwert = Value
            ' Enum values outside these three cases leave mK0 at its previous value. Example: d0 =
            ' 40 gives K1_ 20/40 + 0.33 = 0.83 and K2_ 12/40 + 0.6 = 0.9, both inside their
            ' bounds. d0 = 10 gives 2.33 and 1.8, and both are clamped to 1.
            Select Case mK_Beiwert
                Case EnumDictionary.eK_Beiwert.KEIN
                    mK0 = 1
                Case EnumDictionary.eK_Beiwert.K1_
                    ' With d0 = 0, Double division gives positive infinity, which the upper clamp
                    ' turns into 1.
                    mK0 = 20 / md0 + 0.33
                    If mK0 > 1 Then mK0 = 1
                    If mK0 < 0.5 Then mK0 = 0.5
                Case EnumDictionary.eK_Beiwert.K2_
                    mK0 = 12 / md0 + 0.6
                    If mK0 > 1 Then mK0 = 1
                    If mK0 < 0.7 Then mK0 = 0.7
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Vorgabe der Ränder
    ''' </summary>
    Private mRand_Default(11) As String
#Region "Property Ränder"
    ''' <summary>
    ''' Default Werte für die Ränder
    ''' </summary>
    ''' <param name="Fall">Index für Fall</param>
    Property Rand_Default(ByVal Fall As Byte) As String
        Get
            ' Fall is used directly as the array index. Set_Margin_Default fills only 1 to 11,
            ' index 0 stays Nothing, and indexes above 11 raise an index error.
            Return mRand_Default(Fall)
        End Get
        Set(ByVal Value As String)
            mRand_Default(Fall) = Value
        End Set
    End Property
    ''' <summary>
    ''' Rand is read by position: 1 left, 2 right, 3 top, 4 bottom. Only an upper-case "X" sets a
    ''' flag, and Mid returns an empty string past the end, so a shorter Rand reads False.
    ''' </summary>
    Public ReadOnly Property Rand_Links() As Boolean
        Get
            Return Mid(Rand, 1, 1) = "X"
        End Get
    End Property
    Public ReadOnly Property Rand_Rechts() As Boolean
        Get
            Return Mid(Rand, 2, 1) = "X"
        End Get
    End Property
    Public ReadOnly Property Rand_Oben() As Boolean
        Get
            Return Mid(Rand, 3, 1) = "X"
        End Get
    End Property
    Public ReadOnly Property Rand_Unten() As Boolean
        Get
            Return Mid(Rand, 4, 1) = "X"
        End Get
    End Property
#End Region
    ''' <summary>
    ''' 19 slots, 0 to 18. The constructor fills 1 to 18, and NormAllow indexes the array directly,
    ''' so any index above 18 raises an index error.
    ''' </summary>
    Private mNormAllow(18) As Boolean
#Region "Property Norm"
    ''' <summary>
    ''' Returns the fixed value 13; it is not counted from mNormAllow or from the names in
    ''' NormString.
    ''' </summary>
    Public ReadOnly Property Count_Norm() As Byte
        Get
            Return 13
        End Get
    End Property
    Public Property NormAllow(ByVal Index As Byte) As Boolean
        Get
            Return mNormAllow(Index)
        End Get
        Set(ByVal Value As Boolean)
            mNormAllow(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Norms without a case here return String.Empty; this includes EC2_GER, ETA and SIA_262_2013,
    ''' which Modify does handle.
    ''' </summary>
    Public ReadOnly Property NormString(ByVal norm As EnumDictionary.eNorm) As String
        Get
            Select Case norm
                Case EnumDictionary.eNorm.ZUL : Return "SOLRITO-Zul."
                Case EnumDictionary.eNorm.DIN : Return "DIN 1045"
                Case EnumDictionary.eNorm.POLEN_ZUL : Return "SOLRITO-Zul. (PL)"
                Case EnumDictionary.eNorm.POLEN_DIN : Return "DIN 1045 (PL)"
                Case EnumDictionary.eNorm.BS_ZUL : Return "SOLRITO CARES Appr. TA7 5013"
                Case EnumDictionary.eNorm.BS_8110 : Return "BS 8110"
                Case EnumDictionary.eNorm.DIN_1045_1 : Return "DIN 1045-1"
                Case EnumDictionary.eNorm.SIA_ZUL : Return "SOLRITO SIA 162"
                Case EnumDictionary.eNorm.ÖNORM_ZUL : Return "SOLRITO ÖNORM/Hegger"
                Case EnumDictionary.eNorm.ZUL_DIN1045_1 : Return "SOLRITO-Zul. DIN 1045-1"
                Case EnumDictionary.eNorm.SIA_262_ZUL : Return "SIA 262 Zif/art 0.3"
                Case EnumDictionary.eNorm.SIA_262 : Return "SIA 262"
                Case EnumDictionary.eNorm.PL_2005 : Return "SOLRITO-AT"
                Case EnumDictionary.eNorm.ZUL_HUNG2006 : Return "SOLRITO-H"
                Case EnumDictionary.eNorm.CZ_ZUL : Return "SOLRITO-CZ"
                Case EnumDictionary.eNorm.DAU_ZUL : Return "SOLRITO-DAU"
                Case EnumDictionary.eNorm.BEL_ZUL : Return "SOLRITO-BEL"
                Case EnumDictionary.eNorm.EC2_FRA : Return "SOLRITO-EC2 FRA"
                Case Else : Return String.Empty
            End Select
        End Get
    End Property
    'Definition der String-Bezeichungen SOLRITOArt
#End Region
#Region "Property HDBart"
    ''' <summary>
    ''' Unlisted values return the placeholder text.
    ''' </summary>
    Public ReadOnly Property SOLRITOArtString(ByVal SOLRITOArt As EnumDictionary.eHDBArt) As String
        Get
            Select Case SOLRITOArt
                Case EnumDictionary.eHDBArt.HDB2er3er : Return "2er + 3er Elemente"
                Case EnumDictionary.eHDBArt.HDBcomplete : Return "Komplettelemente"
                Case EnumDictionary.eHDBArt.HDB_F : Return "SOLRITO-F-Elemente2"
                Case EnumDictionary.eHDBArt.LANLADEX_RISS_31 : Return "LANLADEX-RISS Dübelleiste 31"
                Case EnumDictionary.eHDBArt.LANLADEX_31 : Return "LANLADEX Dübelleiste Typ 31"
                Case EnumDictionary.eHDBArt.LANLADEX_32 : Return "LANLADEX Dübelleiste Typ 32"
                Case EnumDictionary.eHDBArt.RISS_STERN : Return "RISS-Stern"
                Case EnumDictionary.eHDBArt.HDB_SteelShearHead : Return "SOLRITO + Stahlpilz"
                Case Else : Return "unbekannt!?"
            End Select
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Fills indexes 1 to 11 with four-character patterns in the same left/right/top/bottom layout
    ''' as Rand; index 0 is not touched. Calling it again resets any values changed through
    ''' Rand_Default.
    ''' </summary>
    Public Sub Set_Margin_Default()
        mRand_Default(1) = "----"
        mRand_Default(2) = "--X0"
        mRand_Default(3) = "X0--"
        mRand_Default(4) = "X0X0"
        mRand_Default(5) = "----"
        mRand_Default(6) = "00X0"
        mRand_Default(7) = "X0X0"
        mRand_Default(8) = "X0X0"
        mRand_Default(9) = "00X0"
        mRand_Default(10) = "----"
        mRand_Default(11) = "X000"
    End Sub
    ''' <summary>
    ''' Valid indexes are 1 to P_Count; index 0 holds no point.
    ''' </summary>
    Public ReadOnly Property P(ByVal Index As Integer) As clsPoint
        Get
            Return Punkt(Index)
        End Get
    End Property
    ''' <summary>
    ''' Upper bound of the 1-based array, so it equals the number of corners: 4 after Modify, or 6
    ''' for fall8.
    ''' </summary>
    Public ReadOnly Property P_Count() As Integer
        Get
            P_Count = Punkt.GetUpperBound(0)
        End Get
    End Property
    ''' <summary>
    ''' Starts from corner 1 and scans the rest, so it needs at least one corner and throws if
    ''' Modify has not yet built Punkt.
    ''' </summary>
    Public ReadOnly Property MinX() As Double
        Get
            MinX = Punkt(1).X
            For i As Integer = 2 To Punkt.GetUpperBound(0)
                If Punkt(i).X < MinX Then MinX = Punkt(i).X
            Next i
        End Get
    End Property
    ''' <summary>
    ''' Same scan as MinX, on the Y coordinates; maxX and MaxY mirror both with the comparison
    ''' reversed.
    ''' </summary>
    Public ReadOnly Property MinY() As Double
        Get
            MinY = Punkt(1).Y
            For i As Integer = 2 To Punkt.GetUpperBound(0)
                If Punkt(i).Y < MinY Then MinY = Punkt(i).Y
            Next i
        End Get
    End Property
    Public ReadOnly Property maxX() As Double
        Get
            maxX = Punkt(1).X
            For i As Integer = 2 To Punkt.GetUpperBound(0)
                If Punkt(i).X > maxX Then maxX = Punkt(i).X
            Next
        End Get
    End Property
    Public ReadOnly Property MaxY() As Double
        Get
            MaxY = Punkt(1).Y
            For i As Integer = 2 To Punkt.GetUpperBound(0)
                If Punkt(i).Y > MaxY Then MaxY = Punkt(i).Y
            Next
        End Get
    End Property
    ''' <summary>
    ''' Overwrites an existing point in place; Index must already exist and hold a point, so index 0
    ''' fails.
    ''' </summary>
    Public Sub SetValuePunkt(ByVal Index As Integer, _
                        ByVal XWert As Double, _
                        ByVal YWert As Double)
        Punkt(Index).X = XWert
        Punkt(Index).Y = YWert
    End Sub
    ''' <summary>
    ''' Discards all previous corners, then grows the array one slot at a time with ReDim Preserve,
    ''' so that each of slots 1 to AnzEckPunkte gets a fresh clsPoint.
    ''' </summary>
    Private Sub NeuEckPunkte(ByVal AnzEckPunkte As Integer)
        ReDim Punkt(0)
        Dim i As Integer
        For i = 1 To AnzEckPunkte
            ReDim Preserve Punkt(i)
            Punkt(i) = New clsPoint
        Next i
    End Sub
    ''' <summary>
    ''' Neue Berechnung d1 bis d4 mit hm5 (20050610)
    ''' </summary>
    Public Sub Modify(ByVal Fall As String, ByVal B As Double, ByVal D As Double, _
                      ByVal rx As Double, ByVal ry As Double)
        Dim lEx As Double
        Dim lEy As Double
        ' Example: hm = 28 gives 140 for the first group of norms and 168 for the second. A norm
        ' in neither list leaves m_hm5 at its last value, which is 0 if it was never computed.
        Select Case mNorm
            Case EnumDictionary.eNorm.ZUL, EnumDictionary.eNorm.DIN, EnumDictionary.eNorm.POLEN_ZUL, EnumDictionary.eNorm.POLEN_DIN, EnumDictionary.eNorm.SIA_ZUL
                m_hm5 = 5 * hm
            Case EnumDictionary.eNorm.BS_ZUL, EnumDictionary.eNorm.BS_8110, EnumDictionary.eNorm.DIN_1045_1, _
                 EnumDictionary.eNorm.ÖNORM_ZUL, EnumDictionary.eNorm.ZUL_DIN1045_1, EnumDictionary.eNorm.SIA_262_ZUL, _
                 EnumDictionary.eNorm.SIA_262, EnumDictionary.eNorm.PL_2005, EnumDictionary.eNorm.ZUL_HUNG2006, _
                 EnumDictionary.eNorm.CZ_ZUL, EnumDictionary.eNorm.DAU_ZUL, EnumDictionary.eNorm.BEL_ZUL, _
                 EnumDictionary.eNorm.EC2_FRA, EnumDictionary.eNorm.EC2_GER, EnumDictionary.eNorm.EC2_ITA, _
                 EnumDictionary.eNorm.EC2_A, EnumDictionary.eNorm.EC2_SWE, EnumDictionary.eNorm.ETA, _
                 EnumDictionary.eNorm.SIA_262_2013_03, EnumDictionary.eNorm.SIA_262_2013
                m_hm5 = 6 * hm
        End Select
        'neue Zugdurchstanzung zusätzlicher hm5-Bugel
        If Fall <> "fall8" Then
            NeuEckPunkte(4)
        Else
            NeuEckPunkte(6)
        End If
        'Eckpunkte setzen
        Select Case Fall
            ' Example for fall1 under ZUL with hm = 28 (m_hm5 = 140), B = 30 and D = 40: P1 =
            ' (-160, -155), P2 = (160, -155), P3 = (160, 155), P4 = (-160, 155). fall5 and fall10
            ' use D in both directions, which gives a square.
            Case "fall1", "fall5", "fall10"
                If Fall = "fall1" Then lEx = B Else lEx = D
                Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - m_hm5)
                Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + m_hm5)
                Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
            ' Only the top flag is tested. With Rand_Oben the top side ends ry beyond the face;
            ' otherwise the bottom side does, whatever Rand_Unten says.
            Case "fall2"
                lEx = B
                If Rand_Oben Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + ry)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                Else
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - ry)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                End If
            ' Only the left flag is tested; when it is False, the right side takes rx even if
            ' Rand_Rechts is False.
            Case "fall3"
                If Rand_Links Then
                    Call SetValuePunkt(1, -D / 2 - rx, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                Else
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + rx, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                End If
            ' The left/right and top/bottom choices are made independently, so exactly one X side
            ' uses rx and one Y side uses ry. fall4 spans B in Y, and fall7 spans D.
            Case "fall4", "fall7"
                If Fall = "fall4" Then lEx = B Else lEx = D
                If Rand_Links Then
                    If Rand_Oben Then
                        Call SetValuePunkt(1, -D / 2 - rx, -lEx / 2 - m_hm5)
                        Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + ry)
                        Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                    Else
                        Call SetValuePunkt(1, -D / 2 - rx, -lEx / 2 - ry)
                        Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + m_hm5)
                        Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                    End If
                Else
                    If Rand_Oben Then
                        Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - m_hm5)
                        Call SetValuePunkt(2, D / 2 + rx, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + ry)
                        Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                    Else
                        Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - ry)
                        Call SetValuePunkt(2, D / 2 + rx, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + m_hm5)
                        Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                    End If
                End If
            ' fall9 sets lEy to 0, so its flagged side lies on the support face; fall6 uses ry for
            ' that side, even when it is the left or right side. The flags are tried left, right,
            ' top, bottom, and only the first one set takes effect. The left and right branches
            ' span B in Y even for fall6, and with no flag set the four corners are never
            ' assigned.
            Case "fall6", "fall9"
                If Fall = "fall9" Then
                    lEx = B
                    lEy = 0
                Else
                    lEx = D
                    lEy = ry
                End If
                If Rand_Links Then
                    Call SetValuePunkt(1, -D / 2 - lEy, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Rechts Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + lEy, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Oben Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + lEy)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Unten Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -lEx / 2 - lEy)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, lEx / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                End If
            ' Six corners form a stepped outline, and the four flag combinations mirror and rotate
            ' it; rx and ry are not used. Example for left and top with D = 40, B = 30 and m_hm5 =
            ' 140: P1 = (-20, -160), P2 = (160, -160), P3 = (160, 20), P4 = (-10, 20), P5 = (-10,
            ' 10), P6 = (-20, 10). Each corner reuses coordinates of the corners before it, so the
            ' order must be kept.
            Case "fall8"


                '===============================================================================
                'Sonderfall (Fall8) Doppel-Bügel 6-Punkte
                '-------------------------------------------------------------------------------
                '                 
                '                    ^                <=P3     <=P2
                '            ^       |                   
                '            |       x2                <=P5     <=P4 
                '            x1      |    
                '            |       v
                '            v     <=P6               <=P1
                '
                '-------------------------------------------------------------------------------               
                If Rand_Links Then
                    If Rand_Oben Then
                        Call SetValuePunkt(1, -D / 2, -D / 2 - m_hm5)
                        Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, D / 2)
                        Call SetValuePunkt(4, Punkt(3).X - (B + m_hm5), Punkt(3).Y)
                        Call SetValuePunkt(5, Punkt(4).X, Punkt(1).Y + m_hm5 + B)
                        Call SetValuePunkt(6, Punkt(1).X, Punkt(5).Y)
                    Else
                        Call SetValuePunkt(1, D / 2 + m_hm5, -D / 2)
                        Call SetValuePunkt(2, Punkt(1).X, D / 2 + m_hm5)
                        Call SetValuePunkt(3, -D / 2, Punkt(2).Y)
                        Call SetValuePunkt(4, Punkt(3).X, Punkt(3).Y - (m_hm5 + B))
                        Call SetValuePunkt(5, Punkt(1).X - (m_hm5 + B), Punkt(4).Y)
                        Call SetValuePunkt(6, Punkt(5).X, Punkt(1).Y)
                    End If
                Else
                    If Rand_Oben Then
                        Call SetValuePunkt(1, -D / 2 - m_hm5, D / 2)
                        Call SetValuePunkt(2, Punkt(1).X, -D / 2 - m_hm5)
                        Call SetValuePunkt(3, D / 2, Punkt(2).Y)
                        Call SetValuePunkt(4, Punkt(3).X, Punkt(3).Y + m_hm5 + B)
                        Call SetValuePunkt(5, Punkt(1).X + m_hm5 + B, Punkt(4).Y)
                        Call SetValuePunkt(6, Punkt(5).X, Punkt(1).Y)
                    Else
                        Call SetValuePunkt(1, D / 2, D / 2 + m_hm5)
                        Call SetValuePunkt(2, -D / 2 - m_hm5, Punkt(1).Y)
                        Call SetValuePunkt(3, Punkt(2).X, -D / 2)
                        Call SetValuePunkt(4, Punkt(2).X + m_hm5 + B, Punkt(3).Y)
                        Call SetValuePunkt(5, Punkt(4).X, Punkt(1).Y - (m_hm5 + B))
                        Call SetValuePunkt(6, Punkt(1).X, Punkt(5).Y)
                    End If
                End If
            ' Like the left/right/top/bottom chain of fall6, but the first flagged side is offset
            ' by rx, and the top and bottom branches span D instead of B in X and Y. With no flag
            ' set, the corners stay unassigned.
            Case "fall11"
                If Rand_Links Then
                    Call SetValuePunkt(1, -D / 2 - rx, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Rechts Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -B / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + rx, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, B / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Oben Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -D / 2 - m_hm5)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, D / 2 + rx)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                ElseIf Rand_Unten Then
                    Call SetValuePunkt(1, -D / 2 - m_hm5, -D / 2 - rx)
                    Call SetValuePunkt(2, D / 2 + m_hm5, Punkt(1).Y)
                    Call SetValuePunkt(3, Punkt(2).X, D / 2 + m_hm5)
                    Call SetValuePunkt(4, Punkt(1).X, Punkt(3).Y)
                End If
        End Select


    End Sub
End Class
