' Ways reinforcement can be entered: ratio, area, bar count or bar distance with diameter, each
' with a Description key.
Option Explicit On
Option Infer Off
Imports SellaVia
Public Enum EInputOptionsReinforcement
    <DescriptionAttribute("RoH")> Ratio
    <DescriptionAttribute("Area")> Area
    <DescriptionAttribute("BarCountAndDiameter")> BarCountAndDiameter
    <DescriptionAttribute("BarDistanceAndDiameter")> BarDistanceAndDiameter
End Enum
