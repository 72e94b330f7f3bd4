' Six read-only Doubles, reached through IDIN10451Result.LoadIncreaseResults, with no behaviour of
' their own.
Namespace Calculation

    Public Interface IDIN10451LoadIncreaseResults

        ReadOnly Property V As Double

        ReadOnly Property M As Double

        ReadOnly Property E As Double

        ReadOnly Property Cx As Double

        ReadOnly Property Cy As Double

        ReadOnly Property C As Double

    End Interface

End Namespace
