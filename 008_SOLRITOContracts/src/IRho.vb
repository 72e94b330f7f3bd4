Imports System.ComponentModel
Imports SellaVia.Common

''' <summary> Factor determining the relationship between the minimum and maximum reinforcement ratio </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IRho
    Inherits SellaVia.Data.IDataXMLValues
    Inherits System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Values come from methods, so data binding cannot target them even though the interface
    ''' raises PropertyChanged.
    ''' </summary>
    Function GetRoh() As Double

    Function GetRohX() As Double

    Function GetRohY() As Double

End Interface
