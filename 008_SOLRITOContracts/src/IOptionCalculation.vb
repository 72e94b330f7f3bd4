''' <summary>
''' Calculation options group holding two Boolean options.
''' </summary>
Public Interface IOptionCalculation
    Inherits IOption

    ReadOnly Property LimitZoneC1_0d As IOption(Of Boolean)
    ReadOnly Property CalculationMinimumBarlengthsAccordingBooklet600 As IOption(Of Boolean)

End Interface
