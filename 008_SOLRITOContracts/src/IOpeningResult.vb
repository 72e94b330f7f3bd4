''' <summary>
''' Result holding two Double values, dui and dua.
''' </summary>
Public Interface IOpeningResult


    ReadOnly Property dui As Double
    ReadOnly Property dua As Double



End Interface
