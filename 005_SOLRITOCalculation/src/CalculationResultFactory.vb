Imports ASFrame.Extensions
Imports SellaVia
Imports SellaVia.Common.DataExchange
Imports SellaVia.Common

Public Class CalculationResultFactory
    Private Function CreateResult_HDBZ(serviceContainer As SOLRITO.Contracts.IApplicationService, ByRef designcode As String, ByRef kernel As SOLRITO.Contracts.ICalculationStrategy) As SOLRITO.Contracts.ICalculationResult
        Dim controller = serviceContainer.GetService(Of SOLRITO.Contracts.IViewController)
        Dim result As SOLRITO.Contracts.ICalculationResult

        Dim list As List(Of HdbZ.Contracts.ISimpleHDBZPosition) = Nothing
        ' Only "ETAD" builds ETADResults, whose arrangement sits under Results; every other code
        ' falls back to ETAResults.
        Select Case designcode
            Case "ETAD"
                Dim hdbzResult = New HdbZ.Results.ETADResults(serviceContainer, kernel)

                If hdbzResult?.StaticResults?.Arrangement Is Nothing Then
                    'Do nothing
                Else
                    ' The drawing model gets its own list holding the elements, not the result's
                    ' collection itself.
                    list = New List(Of HdbZ.Contracts.ISimpleHDBZPosition)(hdbzResult?.StaticResults?.Arrangement?.Elements)
                End If

                result = hdbzResult
            Case Else

                Dim hdbzResult = New HdbZ.Results.ETAResults(serviceContainer, kernel)

                If hdbzResult?.Arrangement Is Nothing Then

                Else
                    list = New List(Of HdbZ.Contracts.ISimpleHDBZPosition)(hdbzResult.Arrangement.Elements)
                End If

                result = hdbzResult
        End Select

        ' Always assigned, so a result without an arrangement sets Nothing and clears positions
        ' left from an earlier run.
        DirectCast(controller.Model, SOLRITO.Project.HDBPosition).CAD.HdbZPositions = list

        Return result

    End Function
End Class
