Imports SellaVia.Data

''' <summary>A headed anchor of a stud rail: diameters (da shaft, dk head) and heights in mm.</summary>
Public Interface IAnchor
    Inherits IDataXMLValues

    ReadOnly Property Type As EnumDictionary.HDBArt
    Property da As Integer
    Property dk As Integer
    Property ha As Integer
    Property hk As Integer
    Property Distance As Double

End Interface

Public Interface IBreakpointPosition
    Inherits IStudrailPosition
End Interface
