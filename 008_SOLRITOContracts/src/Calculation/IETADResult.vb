' Holds two ETA results of the same closed generic type, one static and one seismic, under shared
' error and bond-proof contracts.
Namespace Calculation
Public Interface IETADResult(Of PerimeterTyp, BaseDynType)
        Inherits ICalculationResult, IBondProofResults, ICalculationErrorResult

        ReadOnly Property StaticResults As IETAResult(Of PerimeterTyp, BaseDynType)
        ReadOnly Property SeismicResults As IETAResult(Of PerimeterTyp, BaseDynType)


    End Interface
End Namespace
