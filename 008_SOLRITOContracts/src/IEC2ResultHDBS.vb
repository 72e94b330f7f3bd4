''' <summary>
''' Result that combines calculation, error-ID and HDBS contracts. Left and Right are shadowed so
''' they return the EC2-specific value type.
''' </summary>
Public Interface IEC2ResultHDBS
    Inherits ICalculationResult
    Inherits ICalculationErrorResult
    Inherits IResultHDBS

	Shadows ReadOnly Property Left As IEC2ResultHDBSValues

	Shadows ReadOnly Property Right As IEC2ResultHDBSValues

End Interface
