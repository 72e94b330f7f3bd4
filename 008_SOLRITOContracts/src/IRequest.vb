' Request contracts identified by a String ID, with enums for OK/cancel, OK-only and yes/no
' answers.
Imports SellaVia.Common
Public Interface IRequest
    ReadOnly Property ID As String
End Interface

Public Interface IRequestOption
    ReadOnly Property ID As String
    ReadOnly Property Enabled As Boolean
    ReadOnly Property Params As Dictionary(Of String, Double)
End Interface

''' <summary>
''' The generic form adds a writable Answer of type T, for example one of the enums below.
''' </summary>
Public Interface IRequest(Of T)
    Inherits IRequest
    Property Answer As T
End Interface

Public Enum OkCancelRequest
    Ok = 0
    Cancel = 1
End Enum

Public Enum OkRequest
    Ok = 0
End Enum

Public Enum YesNoRequest
    Yes = 0
    No = 1
    ''' <summary>Default answer of a question that no one has answered yet.</summary>
    Unknown = 2
End Enum
