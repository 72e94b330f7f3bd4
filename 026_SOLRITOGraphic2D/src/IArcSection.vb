' Describes an arc section by its center vector, radius and EMathDirection rotation. StartAngle,
' EndAngle and Angle are read-only, so implementers compute them.
Imports System.ComponentModel

<TypeConverter(GetType(ExpandableObjectConverter))>
Friend Interface IArcSection
    Inherits ISection

    Property CenterVector As SellaVia.Math.Vector2D
    Property Radius As Double
    Property Rotation As EMathDirection

    ReadOnly Property StartAngle As Double
    ReadOnly Property EndAngle As Double

    ReadOnly Property Angle As Double

End Interface
