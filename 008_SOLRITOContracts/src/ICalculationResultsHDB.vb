''' <summary>
''' The three StudrailType strings split the recommendation into inside, outside and between.
''' </summary>
Public Interface ICalculationResultsHDB
    Inherits ICalculationResults

    ''' <summary>
    ''' Gets the recommended safety rails under the slab inside the column [used in: LDB = HDB standard, GSS = stud rail].
    ''' </summary>
    ReadOnly Property StudrailTypeInside As String


    ''' <summary>
    ''' Gets the recommended safety rails under the slab outside the column [used in: LDB = HDB standard, GSS = stud rail].
    ''' </summary>
    ReadOnly Property StudrailTypeOutside As String


    ''' <summary>
    ''' Gets the recommended safety rails in area intermediate [used in: LDB = HDB standard, GSS = stud rail].
    ''' </summary>
    ReadOnly Property StudrailTypeBetween As String


    ''' <summary>
    ''' Gets the maximum permissible distance with a load introduction close to the edge on the wall structure support.
    ''' </summary>
    ReadOnly Property PermissibleAnchorDistanceInSide As Double


    ''' <summary>
    ''' Gets the maximum permissible distance with a load distribution away from the edge.
    ''' </summary>
    ReadOnly Property PermissibleAnchorDistanceOutSide As Double

End Interface
