''' <summary>
''' Five read-only Double ratio values; IDIN10451Result and IDefaultResult both inherit them.
''' </summary>
Public Interface IReinforcementRatioResult

    ReadOnly Property Rho As Double

    ReadOnly Property MaxRho As Double

    ReadOnly Property MinRhoMoments As Double

    ReadOnly Property MinRhoMomentsX As Double

    ReadOnly Property MinRhoMomentsY As Double

End Interface
