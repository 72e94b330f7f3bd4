''' <summary>
''' Start and Clear of the calculation service, the two commands that run and remove a calculation.
''' </summary>
Public Interface ICalculationServiceExtension

    Sub Start()

    Sub Clear()

End Interface
