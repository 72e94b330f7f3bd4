''' <summary>
''' Declares a controller that edits one value as text: Init binds an ID and tag, SetValue returns
''' whether the value was taken, and HasError and Message describe a failure.
''' </summary>
Public Interface IEditController
    Sub Init(ByVal ID As String, ByVal Tag As Object)
    Function GetCaption() As String
    Function GetUnitSymbol() As String
    Function GetValue() As String
    Function SetValue(ByVal value As String) As Boolean
    ReadOnly Property HasError As Boolean
    ReadOnly Property Message() As String
End Interface
