' Option set reached through IPlusService.SIA262Option, holding moment pairs and three Boolean
' switches.
Imports SellaVia.Math

Public Interface ISIA262PlusOption
    Inherits IOption

    ReadOnly Property MomentPairs As IList(Of IOption(Of IMomentOptionPair))

    Property CalculationOnHDB974 As Boolean

    Property SIA2622013Without30PercentReduction As Boolean

    Property IsIntermediateResultTableVisible As Boolean

End Interface
