''' <summary>
''' Read-only view. BoundProofIsSuccess gives the overall outcome and BoundProofList holds the
''' individual IBondProofValues.
''' </summary>
Public Interface IBondProofResults

    ''' <summary>
    ''' Indicates the success of current bound proof.
    ''' </summary>
    ''' <value>
    ''' Is <c>True</c> if current bound proof is success, else <c>False</c>.
    ''' </value>
    ReadOnly Property BoundProofIsSuccess As Boolean

    ''' <summary>
    ''' Gets the list of values of analysis over the load introduction.
    ''' </summary>
    ReadOnly Property BoundProofList As IList(Of IBondProofValues)

End Interface
