''' <summary>
''' Holds the settings for the page-number label drawn on printed pages: prefix, start number,
''' suffix, an on/off switch and a separator. Only the separator is tied to the application
''' settings: the constructor loads it from Print/PageNotationSeparator, and every assignment writes
''' it straight back there.
''' </summary>
Public Class PrintSideNotation
    Implements Contracts.IPrintSideNotation

    Private _Separator As String = String.Empty

    Public Sub New()
        Me.Separator = SellaVia.Setting.GetValue(Of String)("Print", "PageNotationSeparator", String.Empty)
    End Sub

    Public Property SidePreFix As String = String.Empty Implements Contracts.IPrintSideNotation.SidePreFix

    Public Property SideStartNumber As Integer = 1 Implements Contracts.IPrintSideNotation.SideStartNumber

    Public Property SideSuffix As String = String.Empty Implements Contracts.IPrintSideNotation.SideSuffix
    Public Property Enabled As Boolean = True Implements Contracts.IPrintSideNotation.Enabled
    Public Property Separator As String Implements Contracts.IPrintSideNotation.Separator
        Set
            _Separator = value
            SellaVia.Setting.SetValue("Print", "PageNotationSeparator", value)
        End Set
        Get
            Return _Separator
        End Get
    End Property


End Class
