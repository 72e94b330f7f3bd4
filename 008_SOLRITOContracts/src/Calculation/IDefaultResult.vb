' Read-only result contract that adds Boolean flags and Double values to the default type result
' and the reinforcement ratio values.
Imports System
Imports System.ComponentModel


Namespace Calculation

    ''' <summary>
    ''' BetaFactor, Kappa, VRdCt and IsReinforcementRequired have the same names as in
    ''' IDIN10451Result, but the two interfaces share no base that declares them, so code that
    ''' handles both needs separate paths.
    ''' </summary>
    Public Interface IDefaultResult
        Inherits IDefaultTypeResult
        Inherits IReinforcementRatioResult

        ReadOnly Property IsInternColumn As Boolean

        ReadOnly Property IsReinforcementRequired As Boolean

        ReadOnly Property BetaFactor As Double

        ReadOnly Property Kappa As Double

        ReadOnly Property VEd As Double

        ReadOnly Property VEdBetaFactor As Double

        ReadOnly Property VRdMaxHDB As Double

        ReadOnly Property VRdCt As Double

        ReadOnly Property BetaRed As Double

        ReadOnly Property VRdCtAHDB As Double

        ReadOnly Property VRdSy As Double

        ReadOnly Property Nue As Double

    End Interface

End Namespace
