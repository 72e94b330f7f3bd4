''' <summary>Answer of the dialog asking whether to change to another position.</summary>
Public Class PositionChangeEventArgs
    Inherits EventArgs

    Public Property Result As EPositionChangeEventResult

End Class

Public Enum EPositionChangeEventResult
    YES
    NO
End Enum
