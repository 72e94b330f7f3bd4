' Fire protection choice, None or F90, each with a matching Description key.
Option Explicit On
Option Infer Off
Imports SellaVia
Public Enum FireProtectionType
    <DescriptionAttribute("None")> None
    <DescriptionAttribute("F90")> F90
End Enum
