''' <summary>ETA results of an HDB-S calculation; the values are those of EC2.</summary>
Public Interface IETAResultHDBS
    Inherits IEC2ResultHDBS
End Interface

Public Interface IETAResultHDBSValues
End Interface
