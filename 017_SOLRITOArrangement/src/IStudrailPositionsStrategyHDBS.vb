' Contract for an HDBS studrail position strategy: Init takes a position, and two methods with
' identical parameter lists write positions into a list owned by the caller.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS

Public Interface IStudrailPositionsStrategyHDBS


    Sub Init(ByVal position As IPositionHDBS)

    ''' <summary>
    ''' Because this is a Sub, results go into the passed list.
    ''' </summary>
    Sub CreatePositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions), ByVal arrangementHDBS As EAnchorAlignment, ByVal t As Double, ByVal sa As Double, ByVal sb As Double, ByVal lA As Double, ByVal beff As Double, ByVal sumAnchorCounts As Integer, ByVal ny As Integer)
    Sub AddPositions(ByVal listOfStudrailPositions As List(Of IStudrailPositions), ByVal arrangementHDBS As EAnchorAlignment, ByVal t As Double, ByVal sa As Double, ByVal sb As Double, ByVal lA As Double, ByVal beff As Double, ByVal sumAnchorCounts As Integer, ByVal ny As Integer)


End Interface
