Public Interface IDesignCodeService
    ''' <summary>The design code of the current position; callers cast it to their design code type.</summary>
    ReadOnly Property Code As Object
End Interface

''' <summary>A design code: its ID and the calling code of its country (0 for Europe).</summary>
Public Interface IDesignCode
    ReadOnly Property ID As String
    ReadOnly Property ContryCode As Integer
End Interface
