Namespace Calculation
''' <summary>
''' Declares no members beyond those of IEC2LoadIncreaseResults.
''' </summary>
Public Interface IETALoadIncreaseResults
    Inherits IEC2LoadIncreaseResults
End Interface
End Namespace
