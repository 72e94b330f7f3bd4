' Prints a parts list in two sections: a per-position table of counts, combinations and
' descriptions, then a composition table of summed totals per description. Draw runs
' DrawPartsListOfPositions and then DrawPartsListOfSum on the same PageFrame, so the second
' section continues where the first ended. Both tables read from the IPartsLists object taken from
' the parts-list manager at construction. Each table redraws its own header whenever output
' reaches the first row of a page.
Imports System.Collections.Generic

Imports SOLRITO.Contracts
Imports SOLRITO.Results
Imports SellaVia
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Class for describing the part list print.
''' </summary>
Friend Class PagePrintingPartList : Inherits APrintingSubject

    ''' <summary>
    ''' This class contains the information of each needed pice.
    ''' </summary>
    Private PartsListy As IPartsLists

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PagePrintingPartList"/> class.
    ''' </summary>
    ''' <param name="printer">The printer.</param>
    ''' <param name="pageFrame">The page frame.</param>
    ''' <param name="serviceContainer">The service container.</param>
    Public Sub New(printer As Print_PHYSICAL, pageFrame As PageFrame, serviceContainer As IApplicationService)

        MyBase.New(printer, pageFrame, serviceContainer)
        PartsListy = serviceContainer.GetService(Of IPartsListManager).PartsListy

    End Sub

    ''' <summary>
    ''' Draws the specified drawing context.
    ''' </summary>
    ''' <param name="g">The drawing context.</param>
    ''' <param name="Page">The page.</param>
    Friend Overrides Sub Draw(ByVal g As Graphics, ByVal Page As Integer)
        DrawPartsListOfPositions(g, Page)
        DrawPartsListOfSum(g, Page)
    End Sub

    Private Sub DrawPartsListOfPositions(ByVal g As Graphics, ByVal Page As Integer)

        With PageFrame
            ' Four tabs for the columns after location: count, combinations per position,
            ' description and total. They are defined for a width of 158 and scaled to the client
            ' width.
            Dim cnxTabs() As Single = {30, 45, 65, 140}

            'Breite für alle Elemente in Prozent ermitteln. 
            Dim widthFactor = (.ClientBound.Width / 158)
            For i = 0 To cnxTabs.Length - 1
                cnxTabs(i) *= widthFactor
            Next

            Dim fontReference = .Font
            Dim fontBig = New Font("Arial", 16, FontStyle.Bold)
            .Font = fontBig

            .OutTextRow(g, $"{My.Resources.PartsListRessource.DalnonoHDBPartsList}")
            .Font = fontReference
            fontBig.Dispose()
            .Row += 2

            DrawPositionsTableHeader(g, cnxTabs)

            Dim actualPosition As String = String.Empty
            Dim first As Boolean = True

            If PartsListy IsNot Nothing Then
                ' When PartsListy is Nothing, no rows are listed, but the heading and the table
                ' header are still printed.
                For I As Integer = 0 To PartsListy.PartsListSinglePositionsList.Count - 1

                    ' RowOfPage = 1 means the output has moved onto a new page, so the header is
                    ' repeated there and the dotted rule is suppressed for the next group.
                    If .RowOfPage = 1 Then
                        DrawPositionsTableHeader(g, cnxTabs)
                        first = True
                    End If

                    Dim PosBe As IPartsListSinglePositions = PartsListy.PartsListSinglePositionsList(I)

                    ' Positions are grouped as in the order list: the label and a dotted gray rule
                    ' appear only when Position changes from the previous row.
                    If Not actualPosition.Equals(PosBe.Position) Then
                        If Not first Then .LineRow(g, 0.125, DashStyle.Dot, Color.Gray)
                        .OutTextRow(g, PosBe.Position, False)
                        actualPosition = PosBe.Position
                    End If

                    ' The numeric columns sit 5 units right of their tabs. The last call ends the
                    ' row, so each position prints on one row.
                    .OutTextRowf(g, $"</TAB[{(cnxTabs(0) + 5):0}]/>{PosBe.PositionCount}", False)
                    .OutTextRowf(g, $"</TAB[{(cnxTabs(1) + 5):0}]/>{PosBe.CombinationsPerPosition}", False)
                    .OutTextRowf(g, $"</TAB[{cnxTabs(2):0}]/>{PosBe.Description}", False)
                    .OutTextRowf(g, $"</TAB[{(cnxTabs(3) + 5):0}]/>{PosBe.CombinationsPerPositionTotal}")

                    first = False
                Next
            End If

        End With

    End Sub

    ''' <summary>
    ''' The header spans two rows: the first carries all five titles, and the second adds further
    ''' titles under the count, combination and total columns, followed by a rule.
    ''' </summary>
    Private Sub DrawPositionsTableHeader(ByVal g As Graphics, ByVal Tabs As Single())
        With PageFrame
            .OutTextRowf(g, $"</BOLD/{My.Resources.PartsListRessource.Location}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(0):0}]/></BOLD/{My.Resources.PartsListRessource.No}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(1):0}]/></BOLD/{My.Resources.PartsListRessource.CombPer}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(2):0}]/></BOLD/{My.Resources.PartsListRessource.Description}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(3):0}]/></BOLD/{My.Resources.PartsListRessource.NoComp}/>")
            .OutTextRowf(g, $"</TAB[{Tabs(0):0}]/></BOLD/{My.Resources.PartsListRessource.Location}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(1):0}]/></BOLD/{My.Resources.PartsListRessource.Location}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(3):0}]/></BOLD/{My.Resources.PartsListRessource.Total}/>")
            .LineRow(g)
        End With
    End Sub

    Private Sub DrawPartsListOfSum(ByVal g As Graphics, ByVal Page As Integer)

        With PageFrame
            Dim totalTabs() As Single = {0, 20}

            'Breite für alle Elemente in Prozent ermitteln.
            Dim widthFactor = (.ClientBound.Width / 158)
            For i = 0 To totalTabs.Length - 1
                totalTabs(i) *= widthFactor
            Next
            ' Space is left between the two sections, then a new page is started when fewer than
            ' seven rows remain, so the heading and header are not left at the page end apart from
            ' the first sum rows.
            .OutTextRow(3)

            'Starting on a new page if there are less than 7 rows left.
            If PageFrame.RowDistanceToPageEnd() < 7 Then PageFrame.NewPage()

            Dim fontReference = .Font
            Dim fontBig = New Font("Arial", 16, FontStyle.Bold)
            .Font = fontBig

            .OutTextMultiRowf(g, $"{My.Resources.PartsListRessource.DalnonoHDBPartsListComposition}")
            .Font = fontReference
            fontBig.Dispose()
            .Row += 2

            DrawSumTableHeader(g, totalTabs)


            If PartsListy IsNot Nothing Then
                For Cnt As Integer = 0 To PartsListy.PartsListSumOfPositionsList.Count - 1

                    ' The sum rows are not grouped, so only the header is repeated at the top of a
                    ' new page.
                    If .RowOfPage = 1 Then DrawSumTableHeader(g, totalTabs)

                    Dim PosBe As IPartsListSumOfPositions = PartsListy.PartsListSumOfPositionsList(Cnt)

                    .OutTextRowf(g, $"</TAB[{(totalTabs(0)):0}]/>{PosBe.CombinationsSumTotal}", False)
                    .OutTextRowf(g, $"</TAB[{(totalTabs(1)):0}]/>{PosBe.Description}")
                Next

            End If

        End With

    End Sub

    ''' <summary>
    ''' Two header rows: the first holds titles for the two columns, and the second places another
    ''' title under the first column, followed by a rule.
    ''' </summary>
    Private Sub DrawSumTableHeader(ByVal g As Graphics, ByVal Tabs As Single())
        With PageFrame
            .OutTextRowf(g, $"</TAB[{Tabs(0):0}]/></BOLD/{My.Resources.PartsListRessource.NoComp}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(1):0}]/></BOLD/{My.Resources.PartsListRessource.Description}/>")
            .OutTextRowf(g, $"</TAB[{Tabs(0):0}]/></BOLD/{My.Resources.PartsListRessource.Total}/>")
            .LineRow(g)
        End With
    End Sub
End Class
