' Sets a marking's insert point, number and text, either from a vp_Point or from raw x and y.
Imports SellaVia.ViewGraphic

Public Interface IMarking

    Sub SetValues(insertPoint As vp_Point, posNumber As String, posMarking As String)
    Sub SetValues(x As Double, y As Double, posNumber As String, posMarking As String)
End Interface
