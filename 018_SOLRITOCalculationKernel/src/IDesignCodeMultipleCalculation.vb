' A design-code calculation that itself also exposes a base calculation and a list of further
' calculations.
Option Explicit On

Public Interface IDesignCodeMultipleCalculation
    Inherits IDesignCodeCalculation


    ReadOnly Property SetOfCalculations As IList(Of IDesignCodeCalculation)
    ReadOnly Property BaseCalculation As IDesignCodeCalculation

End Interface
