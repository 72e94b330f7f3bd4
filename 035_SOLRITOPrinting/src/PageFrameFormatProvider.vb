''' <summary>
''' Builds the PageFrame markup ("&lt;/TAG/content/&gt;") that SellaVia's FString draws.
''' </summary>
Public Class PageFrameFormatProvider
    Implements IPageFrameFormatProvider

    ''' <summary>
    ''' Each marker wraps the value as "&lt;/TAG/value/&gt;"; the value goes in unchanged, with no
    ''' escaping of the "/" or "/&gt;" inside it.
    ''' </summary>
    Public Function Bold(value As String) As String Implements IPageFrameFormatProvider.Bold
        Return $"</BOLD/{value}/>"
    End Function

    Public Function Underline(value As String) As String Implements IPageFrameFormatProvider.Underline
        Return $"</UNL/{value}/>"
    End Function

    Public Function Format(value As Double, Optional formatStyle As String = "0.00") As String Implements IPageFrameFormatProvider.Format
        ' ToString uses the current culture, so Format(1234.5) gives "1234.50", or "1234,50" where
        ' the decimal separator is a comma.
        Return value.ToString(formatStyle)
    End Function

    Public Function Italic(value As String) As String Implements IPageFrameFormatProvider.Italic
        Return $"</ITA/{value}/>"
    End Function

    Public Function Down(value As String) As String Implements IPageFrameFormatProvider.Down
        Return $"</BOT/{value}/>"
    End Function

    Public Function Top(value As String) As String Implements IPageFrameFormatProvider.Top
        Return $"</TOP/{value}/>"
    End Function

    Public Function Tab(tabValue As Double) As String Implements IPageFrameFormatProvider.Tab
        ' The tab position is also written with the current culture, so 12.5 can appear as "12.5"
        ' or "12,5".
        Return $"</TAB/{tabValue}/>"
    End Function

    Public Function Tab(value As String, tabValue As Double) As String Implements IPageFrameFormatProvider.Tab
        ' The tab marker comes before the value, so the value starts at that tab position.
        Return $"</TAB/{tabValue}/>{value}"
    End Function

    Public Function Symbol(value As String) As String Implements IPageFrameFormatProvider.Symbol
        Return $"</SYM/{value}/>"
    End Function

    ''' <summary>A root of degree e whose bar runs over the value.</summary>
    Public Function Root(value As String, e As Integer) As String Implements IPageFrameFormatProvider.Root
        ' Root("200/d", 2) gives "</SQR/2/>200/d</SQR/E/>": the opening marker carries the degree
        ' and the second SQR marker closes the bar after the value.
        Return $"</SQR/{e}/>{value}</SQR/E/>"
    End Function

    ''' <summary>A variable name with its index set below; no index gives the name alone.</summary>
    Public Function Var(n As String, i As String) As String Implements IPageFrameFormatProvider.Var
        ' A null or empty index returns the name as it is, so Var("k", "") is "k" and Var("u",
        ' "1") is "u</BOT/1/>".
        If String.IsNullOrEmpty(i) Then Return n
        Return $"{n}</BOT/{i}/>"
    End Function

End Class
