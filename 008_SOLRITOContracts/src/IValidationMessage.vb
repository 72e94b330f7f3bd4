''' <summary>
''' Validation message with an ID, a type, a text and property names; it is comparable, so lists of
''' messages can be sorted.
''' </summary>
Public Interface IValidationMessage
    Inherits IComparable(Of IValidationMessage)

    ReadOnly Property ID As Integer

    ReadOnly Property Type As EValidationType

    ReadOnly Property Text As String

    ReadOnly Property PropertyName As String

    ReadOnly Property DepencyProperty As String

End Interface
