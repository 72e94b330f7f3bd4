' Read-only bond-proof quantities, each typed by its measurement kind (Linear, Surface,
' Distributedload) rather than as a raw Double. The one exception is a plain Integer count. All
' members are getters, so an instance is a finished result and is never edited.
Imports SellaVia.Measurement
Imports System.ComponentModel


''' <summary>
''' ExpandableObjectConverter lets a property grid show an instance as an expandable node listing
''' these members.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IBondProofValues

    ReadOnly Property lu As Linear
    ReadOnly Property b As Linear
    ReadOnly Property u As Linear

    ReadOnly Property uStart As Linear
    ReadOnly Property uEnd As Linear

    ReadOnly Property Au As Surface

    ReadOnly Property veda As Distributedload
    ReadOnly Property ved As Distributedload
    ReadOnly Property vede As Distributedload

    ReadOnly Property vrd_max As Distributedload

    ReadOnly Property vRd_c As Distributedload
    ReadOnly Property vRd_sy_HDB As Distributedload
    ReadOnly Property vRd_sy_MT As Distributedload
    ReadOnly Property vRd_sy_ZT_1m As Distributedload

    ReadOnly Property req_vRd_sy_ZT As Distributedload

    ReadOnly Property req_Distance_ZT As Linear

    ReadOnly Property req_ExtravRd_sy_HDB As Distributedload
    ''' <summary>
    ''' req_ExtraHDBAnchorCount is a plain Integer, unlike the measurement-typed members around it.
    ''' </summary>
    ReadOnly Property req_ExtraHDBAnchorCount As Integer
    ReadOnly Property req_HDBDiameter As Linear

    ReadOnly Property z As Linear

End Interface
