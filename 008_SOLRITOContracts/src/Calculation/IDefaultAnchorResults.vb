' Read-only anchor counts, one Integer property for each suffix 10, 12, 14, 16, 18, 20, 24 and 25,
' plus the Double ha.
Namespace Calculation

    Public Interface IDefaultAnchorResults

        ReadOnly Property AnchorCount10 As Integer

        ReadOnly Property AnchorCount12 As Integer

        ReadOnly Property AnchorCount14 As Integer

        ReadOnly Property AnchorCount16 As Integer

        ReadOnly Property AnchorCount18 As Integer

        ReadOnly Property AnchorCount20 As Integer

        ReadOnly Property AnchorCount24 As Integer

        ReadOnly Property AnchorCount25 As Integer

        ReadOnly Property ha As Double

    End Interface

End Namespace
