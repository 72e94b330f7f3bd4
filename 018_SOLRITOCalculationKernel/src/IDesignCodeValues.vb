Option Explicit On 
Public Interface IDesignCodeValues

    ''' <summary>
    ''' A plain Integer, so this contract enforces no range on it.
    ''' </summary>
    Property UnitCase As Integer
    Property c_Angle As Double
    Property dm As Double
    Property e_Angle As Double

End Interface
