''' <summary>
''' Contract for one printing variant: the page frame, position, services and tab stop it works
''' with, and one drawing method for each page section (header, input, calculation, graphic info
''' text).
''' </summary>
Public Interface ISpecificPrinting
    Property PageFrame As SellaVia.PageFrame
    Property Position As SOLRITO.Contracts.IBasePosition
    Property TabStop As Integer
    ReadOnly Property GraphicInfoTextRowCount As Integer
    Property ServiceContainer As SOLRITO.Contracts.IApplicationService
    ReadOnly Property IsShowGraphic As Boolean
    Sub PrintHeader(g As Graphics, Page As Integer)
    Sub PrintInput(g As Graphics, Page As Integer)
    Sub PrintCalculation(g As Graphics, Page As Integer)
    Sub PrintGraphicInfoText(g As Graphics, Page As Integer)
End Interface
