''' <summary>
''' Contract for producing formatted text: styling wrappers, number formatting (default pattern
''' "0.00"), tab positions, symbols, roots and variable names. Each member returns a string for the
''' caller to place in the printed text.
''' </summary>
Public Interface IPageFrameFormatProvider
    Function Bold(ByVal value As String) As String
    Function Underline(ByVal value As String) As String
    Function Format(ByVal value As Double, Optional ByVal formatStyle As String = "0.00") As String
    Function Italic(ByVal value As String) As String
    Function Down(ByVal value As String) As String
    Function Top(ByVal value As String) As String
    Function Tab(ByVal tabValue As Double) As String
    Function Tab(ByVal value As String, ByVal tabValue As Double) As String
    Function Symbol(ByVal value As String) As String
    Function Root(ByVal value As String, ByVal e As Integer) As String
    Function Var(ByVal n As String, ByVal i As String) As String
End Interface
