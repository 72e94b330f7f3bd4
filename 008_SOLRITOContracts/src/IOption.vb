' Option with an untyped Value and a reset through SetDefault; the generic form adds a typed
' Value.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IOption
    Inherits INotifyPropertyChanged

    ReadOnly Property Value As Object

    Sub SetDefault()

End Interface

Public Interface IOption(Of T)
    Inherits IOption

    ''' <summary>
    ''' Shadows hides rather than overrides, so code holding a plain IOption still reads the Object
    ''' Value.
    ''' </summary>
    Shadows ReadOnly Property Value As T

End Interface
