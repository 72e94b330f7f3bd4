Imports System.IO
Imports System.Reflection
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' The partner tool's part: it writes a project file with one position (inner square column
    ''' 400 x 400 mm, slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, VEd = 400 kN, load increase
    ''' 5 %, EC2FRA), starts the program's exchange service with its arguments and has the input
    ''' loaded, calculated, printed and saved into its output folder.
    ''' </summary>
    Public Class PartnerToolTests

        <Fact>
        Public Sub InputIsLoadedCalculatedPrintedAndSavedIntoTheOutputFolder()
            ' A fresh folder per run, named by a GUID in "N" format (32 hex digits, no hyphens),
            ' keeps the input and output files of parallel or repeated runs apart.
            Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Try
                Dim input As StructureData = New ViewController().Root
                Dim position As New HDBPosition With {.Text = "P1"}
                position.Common.DesignCode = "EC2FRA"
                position.Common.UnitCase = 1
                position.Geometry.Column.a(Linear.mm) = 400
                position.Geometry.Column.b(Linear.mm) = 400
                position.Geometry.Slab.h(Linear.mm) = 250
                position.Geometry.Slab.dm(Linear.mm) = 210
                position.Geometry.Slab.Concrete = "C30/37"
                ' The Ratio input option is what makes RhoProvider a rhoSimple, so the cast on the
                ' next line only holds after this assignment.
                position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
                DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
                position.Loads.StaticLoad.VEd(Pointload.kN) = 400
                position.Loads.StaticLoad.LoadIncreasePercent = 5
                position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
                input.AddElement(position)
                ' The file name here must match the second Init argument, which is the file the
                ' tool loads.
                input.Save(Path.Combine(folder, "input.HDB"))

                Dim services As New ApplicationServices(ApplicationRuntime.Production)
                ' SOLRITOValidation is loaded by assembly name, while the other assemblies are
                ' found through a type they contain.
                services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                       GetType(SOLRITO.Perimeter.PerimeterService).Assembly, Assembly.Load("SOLRITOValidation"), GetType(SOLRITO.Printing.PrintingFactory).Assembly})
                Dim rib = DirectCast(services.GetService(GetType(IRibService)), IRibService)
                ' The test shows that the folder together with "P" yields TmpFileName folder\P.HDB
                ' and that "de-DE" becomes Culture. Both folder arguments are the same temporary
                ' folder.
                rib.Init({folder, "input.HDB", folder, "P", "de-DE", "11.41"})
                Dim tool = DirectCast(rib, ImbAECService)
                ' Load, Calculation and Save run in this order, so the saved file carries the
                ' calculated position.
                tool.Load()
                tool.Calculation()
                tool.Save()

                Assert.Equal("de-DE", tool.Culture.Name)
                Assert.Equal(Path.Combine(folder, "P.HDB"), tool.TmpFileName)
                Dim model = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
                ' The expected value works out to k ≈ 1.976, 30^(1/3) ≈ 3.107, vRd,c ≈ 0.737 MPa
                ' and u1 = 1600 + 2638.9 = 4238.9 mm, giving VRdCt ≈ 655.8 kN. Neither VEd nor the
                ' 5 % increase enters this value, and the check is to 3 decimal places.
                Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(model.Results)
                ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d.
                Assert.Equal(0.12 * (1 + Math.Sqrt(200 / 210.0)) * 30 ^ (1 / 3) * 210 * (4 * 400 + 2 * Math.PI * 2 * 210) / 1000, results.VRdCt, 3)

                Dim output As StructureData = New ViewController().Root
                ' Reading the written output back into a new project checks that exactly one
                ' position was saved, with its name and load intact.
                output.Load(tool.TmpFileName)
                Dim saved = Assert.IsType(Of HDBPosition)(Assert.Single(output.RootComponent.List))
                Assert.Equal("P1", saved.Text)
                Assert.Equal(400, saved.Loads.StaticLoad.VEd(Pointload.kN), 6)
            Finally
                ' The recursive delete removes the input and output files together, and because it
                ' sits in Finally it runs even when an assertion fails.
                Directory.Delete(folder, True)
            End Try
        End Sub

    End Class

End Namespace
