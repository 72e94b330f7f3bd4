Public Interface ICalculationResults

    ''' <summary>
    ''' Gets a value indicating whether a reinforcement is required.
    ''' </summary>
    ReadOnly Property IsReinforcementNessessary As Boolean

    ''' <summary>
    ''' Positions come back as an IStudrailPositions object, while StudrailType is plain text.
    ''' </summary>
    ReadOnly Property StudrailPositions As IStudrailPositions

    ReadOnly Property StudrailType As String

End Interface
