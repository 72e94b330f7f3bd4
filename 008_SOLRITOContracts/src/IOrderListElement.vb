''' <summary>
''' Order list line: position, design code, marking and accessories, with Count as the only writable
''' member.
''' </summary>
Public Interface IOrderListElement

    ReadOnly Property Position As String
    ReadOnly Property DesignCode As String
    Property Count As Integer
    ReadOnly Property Marking As String
    ReadOnly Property Accessories As List(Of IAccessory)

End Interface
