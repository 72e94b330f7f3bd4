Imports System.Windows.Threading

''' <summary>
''' The application's message pump, for loops on the UI thread that wait on work done elsewhere.
''' </summary>
Public NotInheritable Class HdbApplication

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Lets the dispatcher of the calling thread process what waits at a higher priority than
    ''' background.
    ''' </summary>
    Public Shared Sub DoEvents()
        Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                        End Sub))
    End Sub

End Class
