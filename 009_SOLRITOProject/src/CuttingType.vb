' Four cutting variants, each tagged with a Description key, e.g. II_MeterElements_Module carries
' "OneMeterElementsAndModules".
Imports SellaVia

Public Enum CuttingType
    <DescriptionAttribute("OneMeterElements")>
    I_MeterElements
    <DescriptionAttribute("OneMeterElementsAndModules")>
    II_MeterElements_Module
    <DescriptionAttribute("OneMeterElementsAndInfills")>
    III_Module_InfillBlocks
    <DescriptionAttribute("PointSupport")>
    IV_PointSupport
End Enum
