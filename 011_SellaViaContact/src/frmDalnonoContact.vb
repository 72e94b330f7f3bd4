''' <summary>
''' Shows one tab per country contact in a modal dialog that the OK button closes. CreateViews runs
''' before ShowDialog. It clears the tabs and images, then adds each flag at its list index, so an
''' ImageIndex equal to the loop count selects that tab's own flag. Each tab is titled with the
''' country identifier and filled with a docked contact view.
''' </summary>
Friend Class frmDalnonoContact
    Inherits System.Windows.Forms.Form

    Public Sub Display(contacts As ICountryContacts)
        CreateViews(contacts)
        ShowDialog()
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Close()
    End Sub

    Private Sub CreateViews(contacts As ICountryContacts)

        TabControl1.TabPages.Clear()
        ImageList1.Images.Clear()


        For count As Integer = 0 To contacts.Countries.Count - 1

            Dim contact As IContactData = contacts.Countries(count)

            Dim tabPage As New TabPage
            ImageList1.Images.Add(contact.Flag)
            tabPage.ImageIndex = count
            tabPage.Text = contact.CountryID

            Dim view As New ContactUserControl
            view.Dock = DockStyle.Fill
            view.CreateView(contact)
            tabPage.Controls.Add(view)

            TabControl1.Controls.Add(tabPage)
        Next

    End Sub

End Class
