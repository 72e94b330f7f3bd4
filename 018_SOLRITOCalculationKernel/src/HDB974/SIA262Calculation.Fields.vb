Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary

Namespace HDB974

    ''' <summary>
    ''' Fields of the SIA 262 calculation and the geometry values the perimeter classes read through
    ''' ISIAClass (clsSOLRITO_u, clsHDB_u).
    ''' </summary>
    Partial Public Class SIA262Calculation
        Implements ISIAClass

        ''' <summary>
        ''' Keys of Get_dm: the number in each name is its value; 19 has no key.
        ''' </summary>
        Private Enum edm
            ''' <summary>
            ''' Each value is written out, so adding, moving or removing a member leaves the other
            ''' keys unchanged; VB accepts two members with the same value without error, so a new
            ''' key needs a number that no other member uses.
            ''' </summary>
            dm_1_kr = 1
            dm_2_zulElemabst_Aussen = 2
            dm_3_ua = 3
            dm_4_Vrda = 4
            dm_5_ucrit = 5
            dm_6_VRd = 6
            dm_7_VRdeff = 7
            dm_8_VRd_max = 8
            dm_9_maxVRd_max = 9
            dm_10_kr_ucrit = 10
            dm_11_kr_VRdmax = 11
            dm_12_nue = 12
            dm_13_15Proz = 13
            dm_14_AnchorCount = 14
            dm_15_BladeColumn = 15
            dm_16_minOmega = 16
            dm_17_maxOmega = 17
            dm_18_zulElemabst = 18
            dm_20_ke_red = 20
            dm_21_mRd = 21
            dm_22_lx = 22
            dm_23_krmin = 23
            dm_24_mRd_gr_maxmRd = 24
            dm_25_roh = 25
            dm_26_radial_Anchor_Distance = 26
        End Enum

        ''' <summary>Anchor-head term of the rail length; the same band formula takes 80 in DesignCodeMethodBase and Ec2FraCalculation.</summary>
        Private Const dAk As Integer = 80

        ''' <summary>
        ''' The Double fields hold 0 until a calculation step sets them, and VB Double division does
        ''' not throw, so dividing by one still at 0 gives Infinity or NaN instead of an error.
        ''' </summary>
        Private m_a0 As Double
        Private m_b0 As Double
        Private m_delta As Double
        Private m_aA0 As Double
        Private m_bA0 As Double
        Private m_deltaA As Double
        Private m_aLu As Double
        Private m_bLu As Double
        Private m_Anom As Double
        Private m_tau_cd As Double
        Private m_fsd As Double
        Private m_dm_x As Double
        Private m_dm_y As Double
        Private m_dm_x_Input As Double
        Private m_dm_y_Input As Double
        Private m_dm_red As Double
        Private m_dmX As Double
        Private m_dmMin As Double
        Private m_hA_PenetrationDepth As Double
        ''' <summary>
        ''' m_MostGrainSize is an Integer beside its Double factor m_MostGrainSize_Factor, so a
        ''' fractional size cannot be stored in it.
        ''' </summary>
        Private m_MostGrainSize As Integer
        Private m_MostGrainSize_Factor As Double
        Private m_a0d_x As Double
        Private m_a0d_y As Double
        Private m_Alfa_F9 As Double
        Private m_Alpha_Rotaxis As Double
        Private m_lx As Double
        Private m_ly As Double
        Private m_roh_x As Double
        Private m_roh_y As Double
        Private m_erf_roh_x As Double
        Private m_erf_roh_y As Double
        Private m_min_roh_x As Double
        Private m_min_roh_y As Double
        Private m_max_roh_x As Double
        Private m_max_roh_y As Double
        Private m_Omega_x As Double
        Private m_Omega_y As Double
        Private m_max_Omega_x As Double
        Private m_max_Omega_y As Double
        Private m_ke As Double
        Private m_ke_u As Double
        Private m_ke_red As Double
        Private m_ke_From As EnumDictionary.eLEF_InputCalculation
        Private m_u_Type As eU_TYP_SIA
        Private m_VRdmaxLimitType As eVRdmaxLimitType
        Private m_Kc As Integer
        Private m_kc4218 As Boolean
        Private m_IsLocalPressureExceeded As Boolean
        Private m_ua As Double
        Private m_deltaVEdSigma0_qD As Double
        Private m_AsSIA As Double
        Private m_AsEmergency As Double
        Private m_maxdsAsEmergency As Double
        Private m_Cost As Double
        Private m_ShowMessage As Boolean
        ''' <summary>
        ''' m_SteelShearHead is a reference that stays Nothing until it is assigned, whatever
        ''' m_WithSteelShearHead holds.
        ''' </summary>
        Private m_WithSteelShearHead As Boolean
        Private m_cSSH As Double
        Private m_SteelShearHead As ISSHProperties
        ''' <summary>
        ''' These arrays are declared without a size and stay Nothing until they are allocated, so
        ''' indexing one before that throws a NullReferenceException.
        ''' </summary>
        Private m_kr() As Double
        Private m_ry_x() As Double
        Private m_ry_y() As Double
        Private m_m0d_x() As Double
        Private m_m0d_y() As Double
        Private m_mRd_x() As Double
        Private m_mRd_y() As Double
        Private m_VRd() As Double
        Private m_VRd_x() As Double
        Private m_VRd_y() As Double

        ''' <summary>
        ''' The fields are private and the properties have no setter, so only this class can change
        ''' m_deltaA, m_aA0 and m_bA0; perimeter classes read whatever value the last step left, or
        ''' 0 before any step.
        ''' </summary>
        Public ReadOnly Property deltaA As Double Implements ISIAClass.deltaA
            Get
                Return m_deltaA
            End Get
        End Property

        Public ReadOnly Property aA0 As Double Implements ISIAClass.aA0
            Get
                Return m_aA0
            End Get
        End Property

        Public ReadOnly Property bA0 As Double Implements ISIAClass.bA0
            Get
                Return m_bA0
            End Get
        End Property

        ''' <summary>
        ''' Until m_u_Type is assigned, it holds the underlying value 0 of eU_TYP_SIA, whether or
        ''' not a member of that enumeration has that value.
        ''' </summary>
        Public ReadOnly Property u_Type As eU_TYP_SIA Implements ISIAClass.u_Type
            Get
                Return m_u_Type
            End Get
        End Property

    End Class

End Namespace
