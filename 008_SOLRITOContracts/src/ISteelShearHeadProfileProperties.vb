Imports SellaVia.Measurement

''' <summary>Cross section of the profiles a steel shear head is made of.</summary>
Public Interface ISteelShearHeadProfileProperties
End Interface

''' <summary>
''' Dimensions of a U-shaped profile, each a Linear measurement, so the caller picks the length unit
''' when reading it.
''' </summary>
Public Interface ISteelShearHeadUProfileProperties
    Inherits ISteelShearHeadProfileProperties
    Property H As Linear
    Property B As Linear
    Property S As Linear
    Property T As Linear
    Property R1 As Linear
    Property R2 As Linear
    Property H1 As Linear
End Interface

''' <summary>
''' Dimensions of an HEB profile, kept as their own type because the set differs from the
''' U-profile's, with TG, TS and one radius R.
''' </summary>
Public Interface ISteelShearHeadHEBProfileProperties
    Inherits ISteelShearHeadProfileProperties
    Property H As Linear
    Property B As Linear
    Property TG As Linear
    Property TS As Linear
    Property R As Linear
End Interface
