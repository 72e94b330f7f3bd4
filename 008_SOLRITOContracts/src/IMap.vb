''' <summary>
''' Moves values between an implementation and a dictionary; getValues takes the dictionary ByRef,
''' so it may replace the caller's reference.
''' </summary>
Public Interface IMap

    Sub getValues(ByRef dictionary As IDictionary)
    Sub setValues(ByVal dictionary As IDictionary)

End Interface
