Imports SOLRITO.Contracts

''' <summary>
''' Implementers must also satisfy every inherited contract, including raising PropertyChanged.
''' </summary>
Public Interface IDesignCodeCalculation
    Inherits IRefresh, ICalculationStrategy, ISetStudAvailable, System.ComponentModel.INotifyPropertyChanged

    Sub Start()

End Interface

Public Interface ISetStudAvailable
    Sub SetStudAvailable()
End Interface
