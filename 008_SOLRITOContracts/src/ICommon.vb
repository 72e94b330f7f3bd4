Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface ICommon
    Inherits IBaseCommon

    ''' <summary>
    ''' A typed Equals overload. Callers reach it only through an ICommon reference.
    ''' </summary>
    Function Equals(ByVal common As ICommon) As Boolean

    Property Product As EProduct

End Interface
