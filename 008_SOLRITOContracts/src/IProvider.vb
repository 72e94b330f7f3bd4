Imports SellaVia.Data
Imports System.ComponentModel
''' <summary> generic provider is a <see cref="INotifyPropertyChanged"/> object </summary>
''' <typeparam name="T"></typeparam>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IProvider(Of T)
    Inherits INotifyPropertyChanged
    Inherits IDataXMLValues

    ''' <summary> Generally allowing access to an object. Often a deep copy. </summary>
    ReadOnly Property Current() As T

End Interface
