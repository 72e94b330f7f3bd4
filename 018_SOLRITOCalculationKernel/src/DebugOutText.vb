''' <summary>
''' Implements IOutText with overloads that write nothing. The zero- and one-argument forms pass an
''' empty string and a line-break flag of True to the matching two-argument form. Both two-argument
''' forms have empty bodies, so no text is ever produced.
''' </summary>
Public Class DebugOutText
    Implements IOutText
    Sub New()

    End Sub

#Region "IDebugOut Members"

    Public Sub fOutText() Implements IOutText.fOutText
        fOutText("", True)
    End Sub

    Public Sub fOutText(ByVal fText As String) Implements IOutText.fOutText
        fOutText(fText, True)
    End Sub

    Public Sub fOutText(ByVal fText As String, ByVal CrLf As Boolean) Implements IOutText.fOutText

    End Sub

    Public Sub OutText() Implements IOutText.OutText
        OutText("", True)
    End Sub

    Public Sub OutText(ByVal text As String) Implements IOutText.OutText
        OutText(text, True)
    End Sub

    Public Sub OutText(ByVal text As String, ByVal crLf As Boolean) Implements IOutText.OutText

    End Sub

#End Region
End Class
