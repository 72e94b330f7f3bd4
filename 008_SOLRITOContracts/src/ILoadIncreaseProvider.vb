' Common base for load-increase variants: an absolute value and a percentage, with view, refresh
' and change notification inherited.
Imports SellaVia.Common
Imports System.ComponentModel

Public Interface ILoadIncreaseProvider
    Inherits INotifyPropertyChanged
    Inherits IView
    Inherits IRefresh

#Region "Properties"

	ReadOnly Property LoadIncrease As Double
	ReadOnly Property LoadIncreasePercent As Double

#End Region
End Interface
