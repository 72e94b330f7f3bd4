Public Interface IDesignCodeService
    ''' <summary>The design code of the current position; callers cast it to their design code type.</summary>
    ReadOnly Property Code As Object
End Interface
