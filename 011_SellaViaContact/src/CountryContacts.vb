Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' Contact data per country, read from the XML file Contact.xml beside this assembly:
''' COUNTRY elements (ID, CODE = phone code, optional FLAG = image file beside the data file)
''' with an ADDRESS and TEXT lines.
''' </summary>
Public Class CountryContacts
    Implements ICountryContacts

    Public Const DefaultFileName As String = "Contact.xml"

    Public ReadOnly Property Countries As New List(Of IContactData) Implements ICountryContacts.Countries

    Public Sub Load()
        ' CodeBase, not Location: a shadow copy of the assembly leaves the data file behind.
        Load(Path.Combine(Path.GetDirectoryName(New Uri(GetType(CountryContacts).Assembly.CodeBase).LocalPath), DefaultFileName))
    End Sub

    ''' <summary>Replaces the list by the countries of the file; a missing file leaves it empty.</summary>
    Public Sub Load(fileName As String)
        Countries.Clear()
        If Not File.Exists(fileName) Then Return

        Dim folder As String = New FileInfo(fileName).DirectoryName
        For Each country As XElement In XDocument.Load(fileName).Root.Elements("COUNTRY")
            Countries.Add(New ContactData(country, folder))
        Next
    End Sub

    Private Class ContactData
        Implements IContactData

        Public Sub New(country As XElement, folder As String)
            CountryID = CStr(country.Attribute("ID"))
            CountryCode = If(CType(country.Attribute("CODE"), Integer?), 0)
            Address = String.Join(Environment.NewLine, If(CStr(country.Element("ADDRESS")), "").Split({vbCr, vbLf}, StringSplitOptions.None).
                                   Select(Function(l) l.Trim).Where(Function(l) l.Length > 0))
            Text = country.Elements("TEXT").Select(Function(t) t.Value).ToList

            Dim flagFile As String = CStr(country.Attribute("FLAG"))
            If flagFile IsNot Nothing AndAlso File.Exists(Path.Combine(folder, flagFile)) Then
                Flag = New Bitmap(Path.Combine(folder, flagFile))
            Else
                Flag = New Bitmap(16, 16)
            End If
        End Sub

        Public ReadOnly Property Flag As Bitmap Implements IContactData.Flag
        Public ReadOnly Property CountryID As String Implements IContactData.CountryID
        Public ReadOnly Property CountryCode As Integer Implements IContactData.CountryCode
        Public ReadOnly Property Text As List(Of String) Implements IContactData.Text
        Public ReadOnly Property Address As String Implements IContactData.Address
    End Class

End Class
