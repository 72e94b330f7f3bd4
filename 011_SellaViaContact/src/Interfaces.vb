''' <summary>
''' Describe a country's contact entry (flag, identifier, text lines, address) and the list of
''' entries that the contact dialog shows as one tab each.
''' </summary>
Public Interface IContactData
    ReadOnly Property Flag As Bitmap
    ReadOnly Property CountryID As String

    ''' <summary>Entspricht der Telefonvorwahl</summary>
    ReadOnly Property CountryCode As Integer
    ReadOnly Property Text As List(Of String)

    ReadOnly Property Address As String

End Interface

Public Interface ICountryContacts
    ReadOnly Property Countries As List(Of IContactData)
End Interface
