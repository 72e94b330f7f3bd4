Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface ICommon
    Inherits IBaseCommon

    ''' <summary>
    ''' A typed Equals overload. Callers reach it only through an ICommon reference.
    ''' </summary>
    Function Equals(ByVal common As ICommon) As Boolean

    Property Product As EProduct

    ''' <summary>The ID of the design code, e.g. "ETAD" or "SIA 262".</summary>
    Property DesignCode As String

End Interface
