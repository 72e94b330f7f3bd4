' Supplies WPF ICommand instances to bind to got-focus and lost-focus notifications.
Imports System.Windows.Input

Public Interface IFocusableCommandProvider

    ReadOnly Property GotFocusCommand As ICommand
    ReadOnly Property LostFocusCommand As ICommand

End Interface
