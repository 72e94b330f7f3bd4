''' <summary>Blade column check of a calculation: side lengths a1, b1 and which side is the blade.</summary>
Public Interface IBladeColumn
    Function IsBladeColumn() As Boolean
    ReadOnly Property IsABladeColumn As Boolean
    ReadOnly Property IsBBladeColumn As Boolean
    ReadOnly Property a1 As Double
    ReadOnly Property b1 As Double
End Interface

Public Interface IAnchorDistanceZoneC
    ReadOnly Property AnchorDistanceZoneC As Double
    ReadOnly Property zcf As Double
    ReadOnly Property zdf As Double
End Interface
