Imports System.IO
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    Public Class ProjectTests

        ''' <summary>
        ''' The ViewController's Root supplies a fresh project for each test.
        ''' </summary>
        Private Shared Function NewData() As StructureData
            Return New ViewController().Root
        End Function

        Private Shared Function NewPosition(text As String, vEd As Double) As HDBPosition
            Dim position As New HDBPosition With {.Text = text}
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            Return position
        End Function

        <Fact>
        Public Sub ProjectWithTwoPositionsIsSavedAndReopened()
            Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".HDB")
            Try
                Dim data As StructureData = NewData()
                data.AddElement(NewPosition("1", 500))
                data.AddElement(NewPosition("2", 620))
                data.Save(fileName)

                Dim reopened As StructureData = NewData()
                reopened.Load(fileName)

                Dim positions = reopened.RootComponent.List.OfType(Of HDBPosition)().ToList()
                Assert.Equal({"1", "2"}, positions.Select(Function(p) p.Text))
                Assert.Equal(620, positions(1).Loads.StaticLoad.VEd(Pointload.kN), 6)
                ' After loading, the first position is selected, and the project counts as
                ' unchanged even though the load filled it.
                Assert.Same(positions(0), reopened.SelectedElement)
                Assert.False(reopened.Changed)
            Finally
                File.Delete(fileName)
            End Try
        End Sub

        <Fact>
        Public Sub ChangedFollowsTheContentNotTheEdits()
            Dim data As StructureData = NewData()
            Dim position = DirectCast(data.AddElement(NewPosition("1", 500)), HDBPosition)
            ' Changed is reset after the add so that only the edits that follow are measured.
            data.Changed = False

            position.Loads.StaticLoad.VEd(Pointload.kN) = 510
            Assert.True(data.Changed)

            ' Restoring the original 500 kN clears Changed again, so the flag compares content
            ' rather than counting edits.
            position.Loads.StaticLoad.VEd(Pointload.kN) = 500
            Assert.False(data.Changed)
        End Sub

    End Class

End Namespace
