' Exposes the steel shear head properties and a Boolean that says whether one is present.
Imports SOLRITO.Contracts.HDBS

Namespace Calculation
Public Interface ISteelShearHeadResults
    ReadOnly Property SteelShearHead As ISSHProperties
    ReadOnly Property WithSteelShearHead As Boolean
End Interface
End Namespace
