Imports System.ComponentModel

''' <summary> Theme override </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IThemesService
    Inherits IService

    ''' <summary> oberservable-capable Property to control Theme of Application by value str. Theme </summary>
    Property Theme As String

    ''' <summary> oberservable-capable Property to Theme of Telerik by value str.  Theme </summary>
    Property TelerikTheme As String

    ''' <summary>
    ''' Theme and TelerikTheme are separate strings; nothing in this contract checks either of
    ''' them against this list.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    ReadOnly Property Themes As IEnumerable(Of String)
End Interface
