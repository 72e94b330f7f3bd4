' One reinforcement bar, placed in 3D by a WPF Vector3D insertion point and direction, with a
' length and a diameter.
Imports System.Windows.Media.Media3D

Public Interface IReinforcementBar
    Property InsertionPoint As Vector3D
    Property Direction As Vector3D
    Property Length As Double
    Property Diameter As Double
    Property ElementType As String
    Property IsMovable As Boolean
End Interface
