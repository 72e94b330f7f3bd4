''' <summary>
''' Untyped command contract; AbstractCommand(Of T) checks each parameter against T.
''' </summary>
Public Interface ICommand
    Event CanExecuteChanged As EventHandler
    Function CanExecute(ByVal parameter As Object) As Boolean
    Sub Execute(ByVal parameter As Object)
End Interface
