' Edge profile of a steel shear head, with a profile type, a name and four Linear dimensions.
Imports SellaVia.Measurement

Public Interface ISteelShearHeadEdgeProfile
    Property Type() As EnumDictionary.ESteelShearHeadProfileType

    Property Name() As String

    Property Height() As Linear

    Property Length() As Linear

    Property Width() As Linear

    Property WebThickness() As Linear
End Interface
