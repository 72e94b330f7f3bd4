Imports System.Drawing

Namespace Table

    ''' <summary>
    ''' Content of one printed table cell: a background fill and its own drawing into the cell.
    ''' </summary>
    Public Interface ICellContent

        Property Background As Brush

        Sub Draw(g As Graphics, rect As RectangleF)

    End Interface

End Namespace
