''' <summary>The contact data of one country as read-only text on a tab of the contact dialog.</summary>
Public Class ContactUserControl
    Inherits UserControl

    Private ReadOnly _TextBox As New TextBox With {.Multiline = True, .ReadOnly = True, .BorderStyle = BorderStyle.None,
                                                   .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(_TextBox)
    End Sub

    Public Sub CreateView(contact As IContactData)
        Dim lines As New List(Of String) From {contact.Address, String.Empty}
        lines.AddRange(contact.Text)
        _TextBox.Lines = lines.ToArray
        _TextBox.BackColor = BackColor
    End Sub

End Class
