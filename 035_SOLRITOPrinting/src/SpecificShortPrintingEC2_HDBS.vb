''' <summary>
''' Reuses SpecificPrintingEC2_HDBS unchanged, with the attribute tagging it for the listed EC2
''' codes and HDB_S category.
''' </summary>
<HdbSpecificPrinting(0, "101", "EC2FRA, EC2D, EC2ITA, EC2A, EC2SWE", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingEC2_HDBS
    Inherits SpecificPrintingEC2_HDBS

End Class
