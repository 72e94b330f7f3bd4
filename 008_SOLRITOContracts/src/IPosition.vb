Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Common


''' <summary> Base contract for anchor arrangement. You need this contract to create a geometry for an anchor arrangement </summary>
Public Interface IPosition
    Inherits IBasePosition

    Property Name As String

    ReadOnly Property Geometry As IGeometry

    ReadOnly Property Loads As ILoads

    ReadOnly Property BondProof() As IBondProof

    ReadOnly Property Pririra As IPririra

    ReadOnly Property Common As ICommon

    ''' <summary>
    ''' This overload does not make the type IEquatable, so List.Contains and Dictionary keys
    ''' use Object.Equals unless the class routes it here.
    ''' </summary>
    Function Equals(position As IPosition) As Boolean

End Interface
