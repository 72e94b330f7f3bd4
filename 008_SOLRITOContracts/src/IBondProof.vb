Imports SellaVia.Data

''' <summary>
''' Equals here only overloads on IBondProof. Hashed collections still go through Equals(Object) and
''' GetHashCode.
''' </summary>
Public Interface IBondProof
    Inherits IDataXMLValues

#Region "Methods"

    ''' <summary>
	''' Returns a value indicating whether this bondProofRoot instance is equal to a specified Bound proof instance.
	''' </summary>
	''' <param name="bondProof"></param>
	''' <returns>Returns <c>true</c> if value of the <paramref name="bondProof" /> parameter equals the value of this instance, otherwise, returns <c>false</c>.</returns>
    Function Equals(ByVal bondProof As IBondProof) As Boolean

#End Region

End Interface
