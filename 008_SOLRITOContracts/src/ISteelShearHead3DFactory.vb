' Builds a WPF ModelVisual3D of a steel shear head from its results.
Imports SOLRITO.Contracts.Calculation
Imports System.Windows.Media.Media3D

Public Interface ISteelShearHead3DFactory

    Function createSteelShearHead(results As ISteelShearHeadResults) As ModelVisual3D
End Interface
