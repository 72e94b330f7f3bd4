Imports ASFrame.Extensions
Imports SellaVia.Data
Imports SellaVia.Math
Imports System.ComponentModel


''' <summary> Object representing a common studrail Position. </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Interface IStudrailPosition
    Inherits IComparable(Of IStudrailPosition)

    ''' <summary>
    ''' IComparable defines the order List.Sort uses; the criterion is left to each
    ''' implementation.
    ''' </summary>
    ReadOnly Property InsertPoint As Vector2D

    ReadOnly Property Direction As Vector2D

End Interface
