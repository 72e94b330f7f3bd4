''' <summary>
''' Spezifischer Nachweisdruck für eine kurze Zusammenfassung des Nachweises, ohne Nachweisschema 'ETAy'
''' </summary>
<HdbSpecificPrinting(0 ,"101","ETASWE, ETAFR, ETAIT, ETANL, ETAPL, ETAES",False,EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingETASWE_HDBS
    Inherits SpecificShortPrintingETA_HDBS

End Class
''' <summary>
''' Spezifischer Nachweisdruck für eine kurze Zusammenfassung des Nachweises, ohne Nachweisschema 'ETAy'
''' </summary>
<HdbSpecificPrinting(0 ,"1,2,3,4,5,6,7,8,9","ETASWE, ETAFR, ETAIT, ETANL, ETAPL, ETAES",False,EPrintingCategory.HDB)>
Public Class SpecificShortPrintingETASWE
    Inherits SpecificShortPrintingETA

End Class
