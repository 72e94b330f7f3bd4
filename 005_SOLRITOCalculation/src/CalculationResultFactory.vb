' Builds the result object for a calculation strategy, choosing its class by the strategy's
' interfaces and then by the design code text. CreateResult sends HDB-Z strategies to
' CreateResult_HDBZ. It then swaps a variants strategy for its selected variant, tries the HDB-S
' result interfaces, and last matches the design code. The HDB-Z path also stores the
' arrangement's elements on the CAD data of the view controller's model, so that model must be an
' HDBPosition.
Imports ASFrame.Extensions
Imports SellaVia
Imports SellaVia.Common.DataExchange
Imports SellaVia.Common

Public Class CalculationResultFactory

    ''' <summary>
    ''' The results of the strategy that has run, for the position: an HDB-Z strategy gives its own
    ''' results, an HDB-S strategy the HDB-S results of its code, an HDB strategy the results of its
    ''' design code, taken from the selected variant where the strategy holds variants. No strategy,
    ''' and a code without result class, give Nothing. The Pririra strategy gives no results here.
    ''' </summary>
    Public Function CreateResult(serviceContainer As SOLRITO.Contracts.IApplicationService, designcode As String, kernel As SOLRITO.Contracts.ICalculationStrategy, pririraKernel As SOLRITO.Contracts.ICalculationStrategy) As Object
        If kernel Is Nothing Then Return Nothing
        ' The HDB-Z test runs on the strategy as passed in, before any variant is selected.
        If TypeOf kernel Is HdbZ.Contracts.IResults OrElse TypeOf kernel Is HdbZ.Contracts.IETADResults Then Return CreateResult_HDBZ(serviceContainer, designcode, kernel)

        If TypeOf kernel Is SOLRITO.Calculation.Kernel.IDesignCodeVariantsCalculation Then
            ' From here on, every type test and every result constructor works on the selected
            ' variant, not the wrapper.
            kernel = DirectCast(kernel, SOLRITO.Calculation.Kernel.IDesignCodeVariantsCalculation).SelectedVariant
        End If

        ' HDB-S interfaces are tested before the design code, so a strategy with one of them gets
        ' an HDB-S result whatever the code says.
        If TypeOf kernel Is SOLRITO.Contracts.IEC2ResultHDBS Then Return New SOLRITO.Results.EC2CalculationResultHDBS(serviceContainer, kernel)
        If TypeOf kernel Is SOLRITO.Contracts.ISIA262ResultHDBS Then Return New SOLRITO.Results.SIA262CalculationResultHDBS(serviceContainer, kernel)
        If TypeOf kernel Is SOLRITO.Contracts.ISIA262_2013ResultHDBS Then Return New SOLRITO.Results.SIA262_2013CalculationResultHDBS(serviceContainer, kernel)

        ' Only exact texts match; for example "EC2" alone fits no case and the function returns
        ' Nothing.
        Select Case designcode
            Case "HDB + DIN 1045-1"
                Return New SOLRITO.Results.HDBDIN10451CalculationResult(serviceContainer, kernel)
            Case "DIN 1045-1"
                Return New SOLRITO.Results.DIN10451CalculationResult(serviceContainer, kernel)
            Case "SWE"
                Return New SOLRITO.Results.SWECalculationResult(serviceContainer, kernel)
            Case "EC2FRA", "EC2A", "EC2D", "EC2ITA", "EC2SWE"
                Return New SOLRITO.Results.EC2CalculationResult(serviceContainer, kernel)
            ' All these ETA codes share one pair of result classes; the interface test below picks
            ' between them.
            Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                ' Only the ETAD calculation with its seismic part gives static and seismic results.
                If TypeOf kernel Is SOLRITO.Contracts.Calculation.IETADResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis) Then
                    Return New SOLRITO.Results.ETADCalculationResult(serviceContainer, kernel)
                End If
                Return New SOLRITO.Results.ETACalculationResult(serviceContainer, kernel)
            Case "SIA 262 03", "SIA 262"
                Return New SOLRITO.Results.SIA262CalculationResult(serviceContainer, kernel)
            Case "SIA 262:2013 03", "SIA 262:2013"
                Return New SOLRITO.Results.SIA2622013CalculationResult(serviceContainer, kernel)
        End Select

        Return Nothing
    End Function

    Private Function CreateResult_HDBZ(serviceContainer As SOLRITO.Contracts.IApplicationService, ByRef designcode As String, ByRef kernel As SOLRITO.Contracts.ICalculationStrategy) As SOLRITO.Contracts.ICalculationResult
        Dim controller = serviceContainer.GetService(Of SOLRITO.Contracts.IViewController)
        Dim result As SOLRITO.Contracts.ICalculationResult

        ' Stays Nothing when there is no arrangement, so the CAD positions are then set to
        ' Nothing, clearing any earlier ones.
        Dim list As List(Of HdbZ.Contracts.ISimpleHDBZPosition) = Nothing
        Select Case designcode
            ' Only the exact code "ETAD" takes this branch; "ETANOR", for example, gets
            ' ETAResults.
            Case "ETAD"
                Dim hdbzResult = New HdbZ.Results.ETADResults(serviceContainer, kernel)

                If hdbzResult?.StaticResults?.Arrangement Is Nothing Then
                    'Do nothing
                Else
                    ' Copies the elements into a new list, so the CAD data holds its own list
                    ' rather than the arrangement's collection.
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

        ' Runs on every HDB-Z call and replaces the previous positions; DirectCast throws if the
        ' model is not an HDBPosition.
        DirectCast(controller.Model, SOLRITO.Project.HDBPosition).CAD.HdbZPositions = list

        Return result

    End Function
End Class
