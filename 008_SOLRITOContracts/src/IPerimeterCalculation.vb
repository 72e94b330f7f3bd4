' Perimeter calculation entry points: one setter for the ucrit perimeter and three overloads for a
' ui perimeter chosen by ID. A Boolean third argument binds to affin and an Integer one to
' unitCase. For example, SetUiPerimeter("x", 1.0, 1) takes the unitCase overload.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IPerimeterCalculation

    Sub SetUcritPerimeter(ByVal ls As Double)
    Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double)
    Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal affin As Boolean)
    Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal unitCase As Integer)

    ReadOnly Property aIsBladeColumn As Boolean
    ReadOnly Property bIsBladeColumn As Boolean

End Interface
