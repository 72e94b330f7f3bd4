''' <summary>
''' Draws itself page by page; the two flags choose black-and-white or fax-oriented output.
''' </summary>
Public Interface IPrintingSubject
    Property ColorBlackWhite As Boolean
    Property OptimizedForFax As Boolean
    Sub Draw(g As Graphics, Page As Integer)
End Interface
