''' <summary> Store side notation options </summary>
Public Interface IPrintSideNotation

    ''' <summary>
    ''' Prefix, separator, start number and suffix are stored separately; this contract fixes no
    ''' order for joining them.
    ''' </summary>
    Property SidePreFix() As String

    ''' <summary> initial page number </summary>
    Property SideStartNumber() As Integer

    ''' <summary> default suffix </summary>
    Property SideSuffix() As String

    ''' <summary> History of saved calculation can be generated </summary>
    Property Enabled() As Boolean

    ''' <summary> Separator character </summary>
    Property Separator() As String

End Interface
