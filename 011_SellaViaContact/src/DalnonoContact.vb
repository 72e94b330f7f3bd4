''' <summary>
''' Keeps one shared contact collection. The CountryContacts property loads it only while it holds
''' no countries. Each Show overload reloads it, either by default or from a given file, and then
''' shows it in a modal dialog that is disposed on close.
''' </summary>
Public Class DalnonoContact

    Private Shared _CountryContacts As New CountryContacts

    Public Shared ReadOnly Property CountryContacts As ICountryContacts
        Get
            If _CountryContacts.Countries.Count = 0 Then
                _CountryContacts.Load()
            End If
            Return _CountryContacts
        End Get
    End Property

    Public Shared Sub Show()
        _CountryContacts.Load()
        ShowDialog()

    End Sub

    Public Shared Sub Show(fileName As String)
        _CountryContacts.Load(fileName)
        ShowDialog()

    End Sub

    Private Shared Sub ShowDialog()

        Using form As New frmDalnonoContact
            form.Display(_CountryContacts)
        End Using

    End Sub

End Class
