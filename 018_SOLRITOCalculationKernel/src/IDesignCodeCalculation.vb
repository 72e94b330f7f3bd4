Imports SOLRITO.Contracts

''' <summary>
''' Implementers must also satisfy every inherited contract, including raising PropertyChanged.
''' Start, Status and Refresh come from ICalculationStrategy.
''' </summary>
Public Interface IDesignCodeCalculation
    Inherits ICalculationStrategy, ICalculationResultsHDB, IBladeColumn, ISetStudAvailable, IRequesting, System.ComponentModel.INotifyPropertyChanged

    ReadOnly Property IsRepeated As Boolean

    Property IsDataWritingBack As Boolean

End Interface

Public Interface ISetStudAvailable
    Sub SetStudAvailable()
End Interface
