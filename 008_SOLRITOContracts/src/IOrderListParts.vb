''' <summary>
''' Read-only contracts for order-list data: a contact address, and accessories that all derive from
''' the empty IAccessory marker so one list can hold every kind. Spacers and clamping brackets have
''' the same count-and-marking shape but stay separate types, so a caller can tell them apart by
''' type; info texts carry text only.
''' </summary>
Public Interface IAddress
    ReadOnly Property Name As String
    ReadOnly Property Person As String
    ReadOnly Property Street As String
    ReadOnly Property PostalCode As String
    ReadOnly Property Phone As String
    ReadOnly Property Fax As String
End Interface

''' <summary>An accessory listed with an order list element (spacers, info texts, ...).</summary>
Public Interface IAccessory
End Interface

Public Interface IAccessorySpacer
    Inherits IAccessory
    ReadOnly Property Count As Integer
    ReadOnly Property Marking As String
End Interface

Public Interface IAccessoryClampingBracket
    Inherits IAccessory
    ReadOnly Property Count As Integer
    ReadOnly Property Marking As String
End Interface

Public Interface IAccessoryInfoText
    Inherits IAccessory
    ReadOnly Property Text As String
End Interface
