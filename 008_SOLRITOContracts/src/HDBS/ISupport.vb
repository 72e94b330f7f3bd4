Imports SellaVia.Measurement

Namespace HDBS
''' <summary>The wall support of an HDB-S position; T is its thickness.</summary>
Public Interface ISupport
    ReadOnly Property T As IMeasurementProperty(Of Linear)
End Interface
End Namespace
