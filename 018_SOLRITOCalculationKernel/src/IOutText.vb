''' <summary>
''' Sends text out through two overload families, OutText and fOutText, each taking nothing, a text,
''' or a text plus a crLf flag.
''' </summary>
Public Interface IOutText
    Sub OutText()
    Sub OutText(text As String)
    Sub OutText(text As String, crLf As Boolean)

    Sub fOutText()
    Sub fOutText(fText As String)
    Sub fOutText(fText As String, crLf As Boolean)

End Interface
