''' <summary>
''' Holds the nested enumerations that the kernel uses for selectable options: norms, K coefficient
''' choice, opening shape, SIA 262 result keys, LEF modes, slab types and HDB kinds. The class has
''' no members beyond these types.
''' </summary>
Public Class EnumDictionary

#Region "Enumeration"
    ''' <summary>
    ''' Numbering starts at 1, so DIN is 2 and ACI318_93 is 30, and 0 matches no member; inserting a
    ''' member shifts every later value.
    ''' </summary>
    Public Enum eNorm
        ZUL = 1                 'Schweiz ZUL (SIA 262)
        DIN
        POLEN_ZUL
        POLEN_DIN
        BS_ZUL
        BS_8110
        DIN_1045_1
        SIA_ZUL         'register the language in the language.xml
        ÖNORM_ZUL
        ZUL_DIN1045_1
        SIA_262_ZUL
        SIA_262
        PL_2005
        ZUL_HUNG2006
        CZ_ZUL
        DAU_ZUL
        BEL_ZUL
        EC2_FRA
        EC2_GER
        EC2_ITA
        SWE_ZUL
        EC2_A
        EC2_SWE
        ETA
        SIA_262_2013_03 'hier und in campare Norm only
        SIA_262_2013
        SIA_ZUL_2017
        SIA_ZUL_2021
        ACI318
        ACI318_93
    End Enum

    ''' <summary>
    ''' KEIN is 0, the value an unset field of this type holds.
    ''' </summary>
    Public Enum eK_Beiwert
        KEIN            '0
        K1_
        K2_
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 is no valid shape.
    ''' </summary>
    Public Enum eLochform
        eRechteck = 1
        eKreis
    End Enum

    Public Enum eSIA262_Value

        e_ucrit

        e_VRdmax

        e_ua


        e_ua_vorh
        e_tmp


    End Enum


    Public Enum eLEF_InputValue
        LEF_Moments
        LEF_Eccentricity
    End Enum

    ''' <summary>
    ''' Undefined = 0 names the default value; LEF_Input is 1 and the rest count on from 2.
    ''' </summary>
    Public Enum eLEF_InputCalculation
        Undefined = 0
        LEF_Input = 1
        LEF_Cal_H525
        LEF_Cal_ZUL
        LEF_Cal_Ölxly
        LEF_SIA_ke
        LEF_SIA_43627
        LEF_EC2
        GI
    End Enum

    Public Enum eLEF_Abmin_ua
        LEF_ua_NONE
        LEF_ua_H525
        LEF_ua_HDB
    End Enum

    Public Enum eSlabTyp
        CastInSituSlab
        PrefabricatedSlab
        BottomPlate
        SingleFoundation
        Balcony
        RidgePlate
        HD
        HQN
    End Enum
    ''' <summary>
    ''' Implicit numbering from 0 makes HDB_SteelShearHead 7; inserting a member shifts all later
    ''' values.
    ''' </summary>
    Public Enum eHDBArt
        HDB2er3er
        HDBcomplete
        HDB_F
        LANLADEX_RISS_31
        LANLADEX_31
        LANLADEX_32
        RISS_STERN
        ''' <summary>
        ''' Typ für Druckzulage, Steelshear_MUW. Caracterisitic moment in DEHA COM
        ''' </summary>
        HDB_SteelShearHead
        HDBD
        HDBDM
        HDBKD
        HDBKK
        HDBM
        HDBsDA
        HALFENSTEIN
        ST
        BA
        ESLD
        Zone_B
        Art03_Big
        Art03_Little
    End Enum
#End Region
End Class
