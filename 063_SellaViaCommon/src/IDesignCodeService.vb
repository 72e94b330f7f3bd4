Public Interface IDesignCodeService
    ''' <summary>The design code of the current position; callers cast it to their design code type.</summary>
    ReadOnly Property Code As Object
    ''' <summary>The design codes to choose from.</summary>
    ReadOnly Property AvailableCodes As IList(Of IDesignCode)
    ''' <summary>Makes the code with this ID the current one.</summary>
    Sub SetCodeAsString(code As String)
End Interface

''' <summary>A design code: its ID and the calling code of its country (0 for Europe).</summary>
Public Interface IDesignCode
    ReadOnly Property ID As String
    ReadOnly Property ContryCode As Integer
End Interface
