' Exposes a single read-only Double, ls, for stud rail results.
Namespace Calculation

    Public Interface IDefaultStudRailResults

        ReadOnly Property ls As Double

    End Interface

End Namespace
