''' <summary> evaluation status with warnings </summary>
Public Interface IStatus
    ''' <summary> is true when no warnings exist </summary>
    ReadOnly Property OK As Boolean
End Interface
