Imports System.IO
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' Checks that the options belonging to a design code survive a save and reload, and that
    ''' changing the design code swaps them.
    ''' </summary>
    Public Class PositionOptionsTests

        <Fact>
        Public Sub DesignCodeOptionsAreSavedAndReopened()
            Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".HDB")
            Try
                Dim data As StructureData = New ViewController().Root
                Dim position As New HDBPosition With {.Text = "1"}
                position.Common.DesignCode = "SIA 262:2013"
                ' The cast depends on the design code set on the previous line. The SIA option
                ' starts at approximation level 2 before the test raises it to 3.
                Dim options = DirectCast(position.Options.Current, SIA262_2013Option)
                Assert.Equal(2, options.ApproximationLevel)
                options.ApproximationLevel = 3
                options.RsX(Linear.mm) = 1200
                ' GetCalcOption(Of T) picks the static load's calculation option by type, which is
                ' why the SIA option exists only after the design code is set.
                Dim loadOption = position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA2622013CalcOption)()
                loadOption.InnerOptions = SIA2622013CalcOption.InnerPerimeterOptions.Momentenschwerpunkt
                loadOption.CompareMoments.a0dx = 6
                data.AddElement(position)
                data.Save(fileName)

                Dim reopened As StructureData = New ViewController().Root
                reopened.Load(fileName)

                Dim read = reopened.RootComponent.List.OfType(Of HDBPosition)().Single()
                Dim readOptions = DirectCast(read.Options.Current, SIA262_2013Option)
                Assert.Equal(3, readOptions.ApproximationLevel)
                Assert.Equal(1200, readOptions.RsX(Linear.mm), 6)
                ' After reloading, the option is fetched through IPerimeterOption and cast back.
                ' This shows it is restored as a SIA2622013CalcOption, not just as some perimeter
                ' option.
                Dim readLoadOption = DirectCast(read.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)(), SIA2622013CalcOption)
                ' Compared with 3, the value the test expects Momentenschwerpunkt to carry when
                ' InnerOptions is read through the interface.
                Assert.Equal(3, DirectCast(readLoadOption, IPerimeterOption).InnerOptions)
                Assert.Equal(6, readLoadOption.CompareMoments.a0dx)
                ' a0dy was never set, so 8 is its initial value, and it survives the round trip
                ' beside the edited a0dx.
                Assert.Equal(8, readLoadOption.CompareMoments.a0dy)
            Finally
                File.Delete(fileName)
            End Try
        End Sub

        <Fact>
        Public Sub ANewDesignCodeReplacesTheOptionsAndAnUnchangedOneKeepsThem()
            Dim position As New HDBPosition
            Dim names As New List(Of String)
            ' Recording every raised name lets the test check that the option instance change and
            ' the change of one of its properties are each announced under a dotted path.
            AddHandler position.PropertyChanged, Sub(s, e) names.Add(e.PropertyName)
            position.Common.DesignCode = "ETAD"
            Dim eta = DirectCast(position.Options.Current, ETAOption)
            eta.IsSoilPressureIterative = True
            position.Common.UnitCase = 2

            ' Changing the geometry case keeps the same ETA option instance, so user edits such as
            ' IsSoilPressureIterative are not lost.
            Assert.Same(eta, position.Options.Current)
            Assert.IsType(Of EC2CalcOption)(position.Loads.StaticLoad.CalcOptions.Single())
            Assert.Contains("Options.Current", names)
            Assert.Contains("Options.Current.IsSoilPressureIterative", names)

            ' EC2SWE offers no Options.Current but does give its load option a SafetyClass of 3.
            ' BEL then leaves the dynamic load with no calculation options.
            position.Common.DesignCode = "EC2SWE"
            Assert.Null(position.Options.Current)
            Assert.Equal(3, position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of EC2SWECalcOption)().SafetyClass)
            position.Common.DesignCode = "BEL"
            Assert.Empty(position.Loads.DynamicLoad.CalcOptions)
        End Sub

    End Class

End Namespace
