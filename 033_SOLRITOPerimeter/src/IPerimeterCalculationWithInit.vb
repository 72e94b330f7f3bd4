Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts

''' <summary>
''' A perimeter calculation that PerimeterCalculationFactory keeps and hands a new design code
''' calculation through Init, instead of making a new one while the kind stays the same.
''' </summary>
Public Interface IPerimeterCalculationWithInit
    Inherits IPerimeterCalculation

    Sub Init(ByVal designCodeCalculation As DesignCodeMethodBase)
End Interface
