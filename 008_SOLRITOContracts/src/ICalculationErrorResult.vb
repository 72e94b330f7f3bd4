''' <summary>
''' ErrorID is a bare Integer; no enumeration here limits its values.
''' </summary>
Public Interface ICalculationErrorResult

    ''' <summary>
    ''' Gets the ID of the current message.
    ''' </summary>
    ReadOnly Property ErrorID As Integer

End Interface
