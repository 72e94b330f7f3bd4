' Exposes a Windows Forms context menu and a callback that returns a file name.
Imports System.Windows.Forms

Public Interface IContextMenuProvider
    Property ContextMenu As ContextMenuStrip
    Property GetFileName As GetFileNameDelegate

    Delegate Function GetFileNameDelegate() As String
End Interface
