Imports System.IO
Imports SellaVia.Contact
Imports Xunit

Public Class CountryContactsTests

    <Fact>
    Public Sub LoadReplacesTheCountriesAndAMissingFileLeavesNone()
        Dim file As String = Path.GetTempFileName()
        ' The address "A", a line feed, then "  B  " is expected as "A", Environment.NewLine, "B":
        ' each line is trimmed and joined with the platform newline.
        IO.File.WriteAllText(file, "<CONTACTS><COUNTRY ID=""XX"" FLAG=""none.png""><ADDRESS>A" & vbLf & "  B  </ADDRESS><TEXT>t</TEXT></COUNTRY></CONTACTS>")
        Dim contacts As New CountryContacts

        contacts.Load(file)
        ' Loading twice still leaves a single country, so Load replaces the list instead of
        ' appending to it.
        contacts.Load(file)
        Dim country As IContactData = contacts.Countries.Single()
        Assert.Equal("A" & Environment.NewLine & "B", country.Address)
        Assert.Equal(0, country.CountryCode)
        Assert.Equal(16, country.Flag.Width)

        IO.File.Delete(file)
        ' Once the file is deleted, Load leaves an empty list without throwing.
        contacts.Load(file)
        Assert.Empty(contacts.Countries)
    End Sub

End Class
