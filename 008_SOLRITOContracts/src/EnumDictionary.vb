''' <summary>
''' The application's enumerations. Where the kernel (018) has a twin (eSlabTyp, eHDBArt), its
''' member names are used here too.
''' </summary>
Namespace EnumDictionary

    ''' <summary>
    ''' The low values are bit flags tested with And by the perimeter calculations: 0 the full
    ''' perimeter, 1 an edge (u-shape, any side), 3 the edge parallel to a (with e), 5 the edge
    ''' parallel to b (with c), 8 the corner, 16 a blade column, 32 tension; SIA 262 numbers its
    ''' own types (2 the long side). Names of one value are the design codes' words for the same
    ''' case; the named shapes start at 1000.
    ''' </summary>
    Public Enum PerimeterType
        None = 0
        NoSides = 0
        NormalPerimeter = 0
        Type_0 = 0
        Type_1 = 1
        SingleConfiguration = 1
        SingleSide_Top_Bottom = 1
        DirectionPerimeter = 1
        DoubleSideAllSides_Left = 1
        LongSide = 2
        Type_3 = 3
        Type_4 = 4
        Type_5 = 5
        SingleSide_Right_Left = 5
        Tucked_in_diagonal = 5
        Inner = 1000
        Outer
        Corner
        CornerInner
        InnenDirekt = 0
        EdgeInTermsOfDepth = 5
        EdgeInTermsOfSpan = 3
        Rectangular = 1007
        InternRound = 0
        InternRectangle = 1009
        InnerColumn = 0
        OuterColumn = 1
        OuterColumnC = 5
        OuterColumnE = 3
        OuterCornerColumn = 8
        OuterRecess = 1015
        BladeColumn = 16
        CircleSpiral3x = 1017
        edge_updown
        edge_updown_Inner = 1
        edge_updown_Outer = 5
        edge_updown_edge = 1021
        uiminRand
        uiminRandFlügel
        uiminRand3Flügel
        uiminRand2fach
        uiminInnen
        uiminEcke
        uiminEckeRand
        umin
        ueb
        ubw
        U
        U3
        WandSt
        EckSt
        Tension = 32
        Points = 1037
        group1
        group2
        group4
        group8
        group16
        Matrix1
        Matrix2
        Matrix3
        SysPerimeter_Compression_NoX
        SysPerimeter_Compression_Y
        SysPerimeter_Corner
        SysPerimeter_EdgeOpening
        SysPerimeter_Hole
        Full
        Free_Side
        Free_Corner
        Free_Wall_1a
        Inner_Corner_1a
    End Enum

    Public Enum SlabTyp
        CastInSituSlab
        PrefabricatedSlab
        BottomPlate
        SingleFoundation
        SolidSlab
        Rib
        ContinuesLeft
        ContinuesRight
    End Enum

    ''' <summary>Element type of an arrangement (stud rails, steel shear heads, HDB-Z, ...).</summary>
    Public Enum HDBArt
        HDB2er3er
        HDBcomplete
        HDB_F
        LANLADEX_RISS_31
        HDB
        HDB2auf1
        HDBSHeadedBoltRailConstructed
        Europilz = 9
        DURASteelShearHead = 10
        HDBZ
        HDBplus
        SOLRITOLight
        SOLRITOStarr
        Plain
        ZD
        ZDB
        Art7
        Art7_off
        Art9
        ArtL_off
        RISS
        RISSDL
        RISSDS
        RISSQUSA
        RSS
        SST
        SSD
        SRB
        URB
        KNB
        N
        CN
        CNL
        BSE
        BHF3
        Special
        Halfenpilz
        SchubkopfInnen
        SchubkopfAussen
        Durchstanzkelche
        e_IsSteelShearHead
        e_IsTopsy
        Einzeldübel
        Längsschiene
        FürDecken
        FürBodenplatten
        FürFundamente
        Balken
        RandBuegel
        T_TS
        m_110
        m_130
        three
        four
        five
    End Enum

    ''' <summary>Basis of the dynamic load (fatigue) check.</summary>
    Public Enum QdynBasis
        None
        Heft525
        H525
        ZUL
        DIN_1045_1
        Z_15_1_213
        LEF_DIN1992_1_1
        Based_on_EC2_ConsiderConcreteStrength
        KombiBetaDynTime
        MaxvalueTime
        MaxQdynValueTime
        Nqu
        Value10
        base_1
    End Enum

    Public Enum ESteelShearHeadType
        Undefiened
        Auto
        hdbHN
        hdbDN
        hdbAN
        hdbUN
        hdbUAN
        DURA
        HSP
        WSP
        SSH
        Selvizo
        UNICAM
        SbD_Typ_1
    End Enum

    Public Enum ESteelShearHeadProfileType
        HEB
        UNP
    End Enum

    ''' <summary>How the program runs: alone or for a partner tool.</summary>
    Public Enum ProgramMode
        Auto
        Interacitve
        allplan
        EClipse
        RIB
        CSM
        MB
        MBenf
        Word
        Steel
        AbLStudent
        dBase3_HDB
    End Enum

    Public Enum ProgramStartType
        STANDARD
        LASTSETTINGS
        USER_DEFINED
    End Enum

    Public Enum ReinforcementElementPosition
        Above
        Below
    End Enum

    Public Enum LatticeGriderOrientation
        Horizontal
        Vertical
    End Enum

    Public Enum ColumnTypeKeSIA
        Internal
        Edge
        Corner
        a_a_EdgewiseColumn
        B_b_FlatwiseColumn2
    End Enum

    ''' <summary>Which multiple of the shear resistance limits VRd,max (SIA 262).</summary>
    Public Enum eVRdmaxLimitType
        VRdmax_2
        VRdmax_3
        VRdmax_35
        VRdmax_4
    End Enum

    Public Enum eU_TYP_SIA
        Red
        Krit
        LEGACY
    End Enum

    ''' <summary>Country of a design code; the value is the country's calling code.</summary>
    Public Enum EDesignCode
        ECC = 0
        NED = 31
        BEL = 32
        FRA = 33
        ESP = 34
        HUN = 36
        ITA = 39
        CHE = 41
        AUT = 43
        GBR = 44
        SWE = 46
        NOR = 47
        POL = 48
        GER = 49
        CZE = 420
    End Enum

End Namespace
