' Holds one read-write set of design-code inputs: an integer unit case, c_Angle and e_Angle, dm,
' h, a, b, c, e and VEd.
Option Explicit On 
Public Interface IDesignCodeValues

    Property UnitCase As Integer
    Property c_Angle As Double
    Property dm As Double
    Property e_Angle As Double
    Property h As Double
    Property a As Double
    Property b As Double
    Property c As Double
    Property e As Double
    Property VEd As Double

End Interface
