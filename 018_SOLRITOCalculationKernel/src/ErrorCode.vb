''' <summary>
''' Error numbers of the HUN 2006 calculation (m_ErrorCode, ErrNr). They carry the numbers that
''' the DIN 1045-1 calculation sets in the same places.
''' </summary>
Public Enum ErrorCode
    VRd_max_Error = 10
    ohneSchubverstärkungGemäH525 = 20
    OhneDruckVerfahren = 30
    n_x_dm_zu_gross = 40
    So_Kleine_Dm = 50
    So_Kleine_Dm_Aussen = 160
    BemessungVRdA = 170
    Unknown_Error = 1000
    Lange_Stud = 1020
End Enum

''' <summary>
''' Warning numbers of the HUN 2006 calculation, passed to OnWaringMsg.
''' </summary>
Public Enum WaringCode
    W_roh_ausrund = 1
    W5_roh_ausrund = 2
    Vrd_max_SigmaC = 3
    BemessungVRdA = 170
    n_x_dm_zu_gross = 1020
End Enum
