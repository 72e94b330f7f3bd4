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

        <Fact>
        Public Sub NonAffineU0SplitOfFall8AndFall9IsThatOfTheSquareColumn()
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly})
            Dim kernelServices As New CalculationKernelServices(app)
            ' A square column 40 x 40 under EC2 and an opening 20 x 20 in front of its right face.
            Dim column = kernelServices.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.d = 40 : column.b = 40
            Dim slab = kernelServices.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.norm = SOLRITO.Calculation.Kernel.EnumDictionary.eNorm.EC2_GER
            Dim opening = kernelServices.GetService(Of clsHDB_DATA_Öffnungen)(GetType(clsHDB_DATA_Öffnungen)).add("1")
            opening.dx = 20 : opening.dy = 20 : opening.xM = 60 : opening.yM = 0
            Dim u = kernelServices.GetService(Of clsSOLRITO_u)(GetType(clsSOLRITO_u))

            ' Without the affine split the four sectors are the square's quarters for every case.
            Dim dui = Function(fall As String)
                          u.Save_Fall(fall)
                          u.Get_delta_u0(2, opening, column, slab, 0, False)
                          Return opening.dui
                      End Function
            Dim square = dui("fall1")
            Assert.True(square > 0)
            Assert.Equal(square, dui("fall8"), 9)
            Assert.Equal(square, dui("fall9"), 9)
        End Sub

    End Class

End Namespace
