' Turns a set of calculation results into positioned stud rails held in one reusable list. Create
' clears that list, reads the current position from the view controller, then dispatches by result
' type: single-type results go to CreateSOLRITO, split right/left results go to CreateHDBS. Each
' path builds a template rail, clones it for the computed positions and moves each copy to its
' insert point and angle. Finally the list's placing is set from the arrangement site of the
' position.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports SellaVia.Math
Imports SellaVia.Measurement

''' <summary>
''' berechnung der schubanschluss, bertachtung im uhrzeigersinn
''' </summary>
''' <remarks></remarks>
Public Class Arrangement
    Implements IArrangement

#Region "Members"

#Region "Properties"

    ''' <summary>
    ''' Every Create call clears and refills this same list instance and returns it to the caller,
    ''' so a list obtained earlier is emptied by the next Create or Clear.
    ''' </summary>
    Private _StudRailList As IRailList = Nothing
    Private _ViewController As IViewController = Nothing
    ''' <summary>
    ''' Refreshed from the view controller's model on each Create; a missing model makes Create
    ''' return Nothing.
    ''' </summary>
    Private _Position As HDBPosition = Nothing
#End Region

#End Region

#Region "Constructor"

    Public Sub New(serviceContainer As SOLRITO.Contracts.IApplicationService)

        ' If no view controller is obtained here, every later Create returns Nothing.
        _ViewController = serviceContainer.GetService(Of SOLRITO.Contracts.IViewController)()
        _StudRailList = New StudrailList(serviceContainer)

    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds one rail and clones it for every further position, so all rails start identical,
    ''' then moves each to its insert point and angle. Results.StudrailType must name a
    ''' SOLRITOArt member, or Enum.Parse throws.
    ''' </summary>
    Private Function CreateSOLRITO(Results As ICalculationResultsHDB) As Boolean

        If (Results.StudrailPositions Is Nothing OrElse Results.StudrailPositions.PositionList Is Nothing OrElse Results.StudrailPositions.PositionList.Count = 0) Then Return False

        Dim SOLRITOArt As EnumDictionary.HDBArt = CType([Enum].Parse(GetType(EnumDictionary.HDBArt), Results.StudrailType), EnumDictionary.HDBArt)
        Dim studrail As New Studrail

        ' Each listed type passes a different fourth argument to Create; any other type uses the
        ' overload without it.
        Select Case SOLRITOArt
            Case EnumDictionary.HDBArt.HDBplus
                studrail.Create(0, 0, Results, -20)
            Case EnumDictionary.HDBArt.SOLRITOStarr, _
                EnumDictionary.HDBArt.SOLRITOLight
                studrail.Create(0, 0, Results, -30)
            Case EnumDictionary.HDBArt.HDBZ
                studrail.Create(0, 0, Results, -40)
            Case Else
                studrail.Create(0, 0, Results)
        End Select

        _StudRailList.Add(studrail)

        ' The first position reuses the template itself, so three positions give the template plus
        ' two clones.
        For i As Integer = 1 To Results.StudrailPositions.PositionList.Count - 1
            _StudRailList.Add(studrail.Clone())
        Next i

        ' Relies on Create having cleared the list first, so the rail at index i belongs to
        ' position i.
        For i As Integer = 0 To Results.StudrailPositions.PositionList.Count - 1
            studrail = DirectCast(_StudRailList(i), Studrail)
            studrail.MoveDrive(Results.StudrailPositions.PositionList(i).InsertPoint.X, Results.StudrailPositions.PositionList(i).InsertPoint.Y, Results.StudrailPositions.PositionList(i).Direction.Angle)
        Next i
        CreateCorridors()
        Return True
    End Function

    ''' <summary>
    ''' Split results carry separate right and left designs. Positions with X of zero or more get
    ''' clones of the right template, positions with negative X get clones of the left one, and a
    ''' side that needs no reinforcement gets no rails. Unlike CreateSOLRITO, the template itself is
    ''' never added. Returns True even when neither side needs reinforcement, leaving the list
    ''' empty.
    ''' </summary>
    Private Function CreateHDBS(Results As ICalculationResultsHDBS) As Boolean

        If (Results.StudrailPositions Is Nothing OrElse Results.StudrailPositions.PositionList Is Nothing OrElse Results.StudrailPositions.PositionList.Count = 0) Then Return False

        Dim Studrail As Studrail = Nothing

        'rechts
        If (Results.RightResults.IsReinforcementNessessary) Then

            Studrail = New Studrail
            Studrail.Create(0, 0, Results.RightResults)
            For i As Integer = 0 To Results.StudrailPositions.PositionList.Count - 1
                ' Stops at the first negative X, so right rails are placed only for the leading
                ' run of positions with X of zero or more.
                If (Results.StudrailPositions.PositionList(i).InsertPoint.X < 0) Then Exit For
                Dim startStudrail As Studrail = DirectCast(Studrail.Clone(), Studrail)
                _StudRailList.Add(startStudrail)
                startStudrail.MoveDrive(Results.StudrailPositions.PositionList(i).InsertPoint.X, Results.StudrailPositions.PositionList(i).InsertPoint.Y, Results.StudrailPositions.PositionList(i).Direction.Angle)
            Next i
        End If

        'links
        If (Results.LeftResults.IsReinforcementNessessary) Then

            Studrail = New Studrail
            Studrail.Create(0, 0, Results.LeftResults)
            For i As Integer = 0 To Results.StudrailPositions.PositionList.Count - 1
                ' Skips rather than stops, so every negative-X position anywhere in the list gets
                ' a left rail.
                If (Results.StudrailPositions.PositionList(i).InsertPoint.X >= 0) Then Continue For
                Dim startStudrail As Studrail = DirectCast(Studrail.Clone(), Studrail)
                _StudRailList.Add(startStudrail)
                startStudrail.MoveDrive(Results.StudrailPositions.PositionList(i).InsertPoint.X, Results.StudrailPositions.PositionList(i).InsertPoint.Y, Results.StudrailPositions.PositionList(i).Direction.Angle)
            Next i
        End If

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Clear runs first, so even a failed call leaves the shared list empty. Results of neither
    ''' supported type build no rails, yet the emptied list is still returned with its placing set.
    ''' </summary>
    Public Function Create(Results As ICalculationResults) As IRailList Implements IArrangement.Create
        Clear()
        If (Results Is Nothing Or _ViewController Is Nothing) Then Return Nothing

        _Position = _ViewController.Model
        If (_Position Is Nothing) Then Return Nothing

        If (TypeOf Results Is ICalculationResultsHDB) Then
            If (Not CreateSOLRITO(DirectCast(Results, ICalculationResultsHDB))) Then Return Nothing
        ElseIf (TypeOf Results Is ICalculationResultsHDBS) Then
            If (Not CreateHDBS(DirectCast(Results, ICalculationResultsHDBS))) Then Return Nothing
        End If


        ' Compares enum names as text; any site other than Crosswise yields Lengthwise.
        If (String.Equals(_Position.Arrangement.Combinations.Site.ToString(), ElementPlacing.Crosswise.ToString())) Then
            _StudRailList.Placing = ElementPlacing.Crosswise
        Else
            _StudRailList.Placing = ElementPlacing.Lengthwise
        End If
        Return _StudRailList
    End Function
    ''' <summary>
    ''' remove all studrail
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        _StudRailList.Clear()
    End Sub
    Private Sub CreateCorridors()
    End Sub

#Region "Modell Properties Changed"


#End Region
End Class
