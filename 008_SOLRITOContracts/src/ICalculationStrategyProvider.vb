Imports SellaVia.Common
Imports System.ComponentModel
Imports SellaVia

''' <summary>
''' Through INotifyPropertyChanged, bound views can follow changes to Status and IsDataWritingBack.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface ICalculationStrategyProvider
    Inherits IRequesting
    Inherits INotifyPropertyChanged
    
#Region "Methods"
    
	Sub Clear()

	Sub StartCalculation()

    Sub Attach()
	Sub Detach()

#End Region

#Region "Properties"
	
	ReadOnly Property CalculationStrategy As ICalculationStrategy

	ReadOnly Property Status As IStatus

    ''' <summary>
    ''' Gets or sets the value indicating whether the data writing back is active.
    ''' </summary>
	Property IsDataWritingBack As Boolean
#End Region
	
End Interface
