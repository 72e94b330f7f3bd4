' A printing variant that is registered through its attribute and reuses the SIA 262 HDBS base
' printing unchanged.
Imports SOLRITO.Project

<HdbSpecificPrinting(0,
                  "101",
                  "SIA 262, SIA 262 03",
                  False,
                  EPrintingCategory.HDB_S)>
Public Class SpecificŜhortPrintingSIA262_2013_HDBS
    Inherits SpecificPrintingSIA262_HDBS

    Public Sub New()
        MyBase.New()

    End Sub

End Class
