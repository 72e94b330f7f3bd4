' Order list service holding elements and address data. It can serialise to an XML string, load
' from an XmlDocument, and show the list for a given parameter.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IOrderListService
    Inherits IService

#Region "Properties"

    ReadOnly Property Elements As IList(Of IOrderListElement)
    ReadOnly Property AddressData As IOrderListAddressData

#End Region

#Region "Methods"

    Function GetXML() As String
    Sub ReadXML(ByVal xmlDoc As System.Xml.XmlDocument)
    Sub Show(ByVal parameter As Object)

#End Region

End Interface
