''' <summary>
''' A command typed on its parameter. Through ICommand it can run only with a parameter of type T
''' (or Nothing); any other parameter makes CanExecute False and Execute throw.
''' </summary>
Public MustInherit Class AbstractCommand(Of T)
    Implements ICommand

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public MustOverride Function CanExecute(ByVal parameter As T) As Boolean
    Public MustOverride Sub Execute(ByVal parameter As T)

    Private Function ICommand_CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return (parameter Is Nothing OrElse TypeOf parameter Is T) AndAlso CanExecute(DirectCast(parameter, T))
    End Function

    Private Sub ICommand_Execute(ByVal parameter As Object) Implements ICommand.Execute
        If parameter IsNot Nothing AndAlso Not TypeOf parameter Is T Then
            Throw New ArgumentException(String.Format("A parameter of type {0} is expected.", GetType(T).Name), NameOf(parameter))
        End If
        Execute(DirectCast(parameter, T))
    End Sub
End Class
