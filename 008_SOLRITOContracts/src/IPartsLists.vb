''' <summary>
''' Parts lists held as two lists: one row per single position and one row per summed description.
''' </summary>
Public Interface IPartsLists

    ReadOnly Property PartsListSinglePositionsList As List(Of IPartsListSinglePositions)
    ReadOnly Property PartsListSumOfPositionsList As List(Of IPartsListSumOfPositions)

End Interface

''' <summary>
''' Row for one position: running number, position label, position count, combinations per position
''' and their total, with a description.
''' </summary>
Public Interface IPartsListSinglePositions

    ReadOnly Property No As Integer
    ReadOnly Property Position As String
    ReadOnly Property PositionCount As Integer
    ReadOnly Property CombinationsPerPosition As Integer
    ReadOnly Property Description As String
    ReadOnly Property CombinationsPerPositionTotal As Integer

End Interface

''' <summary>
''' Summary row giving a total combination count per numbered description.
''' </summary>
Public Interface IPartsListSumOfPositions

    ReadOnly Property No As Integer
    ReadOnly Property Description As String
    ReadOnly Property CombinationsSumTotal As Integer

End Interface
