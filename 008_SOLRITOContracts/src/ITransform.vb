' 2D transforms: translate, rotate, rotate at a point, and mirror across a line.
Imports SellaVia.Math
Public Interface ITransform
    Sub Translate(dx As Double, dy As Double)

    Sub Rotate(angle As Double)

    Sub RotateAt(angle As Double, point As PointD)

    Sub Mirror(mirrorLineBasePoint As PointD, mirrorLineAngle As Double)
End Interface
