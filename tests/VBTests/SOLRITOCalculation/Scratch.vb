Imports System.Reflection
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit
Namespace SOLRITOCalculationTests
    Public Class ScratchTests
        <Fact>
        Public Sub Scratch()
            SellaVia.Log.Logger.LogFile = "/tmp/hdb005.log"
            IO.File.Delete("/tmp/hdb005.log")
            Dim t As New CalculationServiceTests()
            Try
                t.Ec2PositionIsCalculatedAndGetsItsResults()
            Catch ex As Exception
            End Try
            Throw New Exception(If(IO.File.Exists("/tmp/hdb005.log"), IO.File.ReadAllText("/tmp/hdb005.log").Substring(0, Math.Min(3000, IO.File.ReadAllText("/tmp/hdb005.log").Length)), "nolog"))
        End Sub
    End Class
End Namespace
