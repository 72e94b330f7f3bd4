' Order list header data: list and drawing numbers as strings, plus company and delivery addresses
' shown expandable in property grids.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IOrderListAddressData

    ReadOnly Property ListNo As String
    ReadOnly Property DrawingNo As String
    ReadOnly Property Company As IAddress
    ReadOnly Property Delivery As IAddress

End Interface
