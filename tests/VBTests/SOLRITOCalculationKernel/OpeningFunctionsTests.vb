Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' Collision of openings with the column, checked by the kernel's opening functions.
    ''' </summary>
    Public Class OpeningFunctionsTests

        <Fact>
        Public Sub OpeningOverTheRoundedEndOfAnEdgeColumnCollides()
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly})
            Dim kernelServices As New CalculationKernelServices(app)
            ' Fall 11 at the bottom edge, 20 wide and 60 long: a half circle of radius 10 around
            ' (0, 20) closes the column at the top.
            Dim column = kernelServices.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall11" : column.Alfa = 90 : column.b = 20 : column.d = 60
            column.xM = 0 : column.yM = 0
            Dim slab = kernelServices.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.Rand = "---X"
            ' The opening spans x -9 to 5 and y 26 to 40: its right side cuts the half circle at
            ' (5, 28.66), while its left side meets the circle only below it.
            Dim openings = kernelServices.GetService(Of clsHDB_DATA_Öffnungen)(GetType(clsHDB_DATA_Öffnungen))
            Dim opening = openings.add("1")
            opening.dx = 14 : opening.dy = 14 : opening.xM = -2 : opening.yM = 33

            kernelServices.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_Check_Kollision()

            Assert.True(opening.Überschneidung_Stütze)
        End Sub

    End Class

End Namespace
