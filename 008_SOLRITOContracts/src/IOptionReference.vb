''' <summary>
''' Untyped view of an option: its name, current value and default value.
''' </summary>
Public Interface IOptionReference

	ReadOnly Property Name As String
	ReadOnly Property Value As Object
	ReadOnly Property DefaultValue As Object

End Interface
