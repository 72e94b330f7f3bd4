Imports SellaVia.Math

''' <summary>A straight corridor from StartVec to EndVec in which an element can be moved.</summary>
Public Interface ITranslateCorridor
    Property StartVec As Vector2D
    Property EndVec As Vector2D
    Function GetPlumbPointOnSection(p As Vector2D, ByRef studRailDirectionPlumbPointToP As Vector2D) As Vector2D
End Interface
