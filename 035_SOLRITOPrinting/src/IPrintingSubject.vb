''' <summary>
''' Draws itself page by page; the two flags choose black-and-white or fax-oriented output.
''' PageCount is the number of pages the last Draw laid out.
''' </summary>
Public Interface IPrintingSubject
    Property ColorBlackWhite As Boolean
    Property OptimizedForFax As Boolean
    ReadOnly Property PageCount As Integer
    Sub Draw(g As Graphics, Page As Integer)
End Interface
