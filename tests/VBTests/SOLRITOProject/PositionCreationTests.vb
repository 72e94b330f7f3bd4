Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' The ways of creating positions branch in the WPF views (041, 043, 047), which do not run
    ''' here; what they call runs: with the apply button (OK) the position of the same number is
    ''' replaced, with separate buttons (NEW) the copy button adds a numbered copy of the model.
    ''' </summary>
    Public Class PositionCreationTests

        <Fact>
        Public Sub ApplyReplacesThePositionOfTheSameNumberInItsPlace()
            Dim controller As New ViewController
            controller.Add(New HDBPosition With {.Text = "1"})
            controller.Add(New HDBPosition With {.Text = "2"})
            Dim model As New HDBPosition With {.Text = "1"}
            model.Loads.StaticLoad.VEd(Pointload.kN) = 620

            controller.ReplaceDataElement(controller.Root.CurrentComponentContains(model.Text), model)

            Dim positions = controller.Root.RootComponent.List.OfType(Of HDBPosition)().ToList()
            Assert.Equal({"1", "2"}, positions.Select(Function(p) p.Text))
            Assert.Equal(620, positions(0).Loads.StaticLoad.VEd(Pointload.kN), 6)
            Assert.Same(positions(0), controller.Root.SelectedElement)
        End Sub

        <Fact>
        Public Sub TheCopyButtonAddsTheModelNumberedAfterTheHighestCopy()
            Dim controller As New ViewController
            controller.Add(New HDBPosition With {.Text = "Wall"})
            controller.Add(New HDBPosition With {.Text = "Wall (2)"})
            DirectCast(controller.Model, HDBPosition).Text = "Wall"

            controller.CopyDataElement()

            Assert.Equal({"Wall", "Wall (2)", "Wall (3)"}, controller.Root.RootComponent.List.Select(Function(p) p.Text))
            Assert.Equal("Wall (3)", controller.Root.SelectedElement.Text)
        End Sub

        <Fact>
        Public Sub TheCopyNumberCountsNoNameThatOnlyEndsWithTheModelName()
            Dim controller As New ViewController
            controller.Add(New HDBPosition With {.Text = "Wall"})
            controller.Add(New HDBPosition With {.Text = "Old Wall (5)"})
            DirectCast(controller.Model, HDBPosition).Text = "Wall"

            controller.CopyDataElement()

            Assert.Equal("Wall (1)", controller.Root.SelectedElement.Text)
        End Sub

    End Class

End Namespace
