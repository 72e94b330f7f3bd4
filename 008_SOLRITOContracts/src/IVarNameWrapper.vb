''' <summary>
''' Names for one property: the property name, a Name and a String Index.
''' </summary>
Public Interface IVarNameWrapper
    ReadOnly Property PropertyName() As String
    ReadOnly Property Name() As String
    ReadOnly Property Index() As String
End Interface
