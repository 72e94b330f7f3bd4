Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

''' <summary>
''' Base of the EC2-family reports (EC2SWE and the ETA printers): the comparison sign, the rows of
''' the outer perimeter (required against provided perimeter and length), the minimum
''' reinforcement note and the element count.
''' </summary>
Public Class SpecificPrintingEC2
    Inherits SpecificPrintingDefault

    ''' <summary>
    ''' "&lt;", "&gt;" or "=" as the left value is below, above or equal to the right one. Callers
    ''' that want the printed precision to decide round both values first.
    ''' </summary>
    Protected Function GetCompareChar(left As Double, right As Double) As Char
        If left < right Then Return "<"c
        If left > right Then Return ">"c
        Return "="c
    End Function

    ''' <summary>
    ''' The load symbol of the V_Rd,sy check, written as VEdFormat.
    ''' </summary>
    Protected ReadOnly Property VEdFormat_sy As String
        Get
            Return VEdFormat
        End Get
    End Property

    ''' <summary>
    ''' Required against provided outer perimeter. The row stays open, so the caller ends it or
    ''' appends the perimeter type.
    ''' </summary>
    Protected Overridable Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of PerimeterType))
        Dim unit = locAppMeasureUnit.MainLinearUnit
        _PageFrame.OutTextRowf(g, $"{V("u", "out, req")} = {V(perimeter.UReq, unit, True)} {GetCompareChar(perimeter.UReq, perimeter.UAvailable)} {V(perimeter.UAvailable, unit, True)} = {V("u", "out, prov")}", False)
    End Sub

    ''' <summary>
    ''' Required against provided length of the reinforced zone.
    ''' </summary>
    Protected Overridable Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of PerimeterType))
        Dim unit = locAppMeasureUnit.MainLinearUnit
        PrintLine(g, $"{V("l", "s, req")} = {V(perimeter.LsReq, unit, True)}", GetCompareChar(perimeter.LsReq, perimeter.LsAvailable), $"{V(perimeter.LsAvailable, unit, True)} = {V("l", "s, prov")}")
    End Sub

    ''' <summary>
    ''' When Rho lies below the ratio the minimum moments ask for, prints the required ratios in x
    ''' and y; the resource text breaks its rows with the two characters \n.
    ''' </summary>
    Protected Sub PrintComment10529(g As Graphics, results As IReinforcementRatioResult)
        With Me.PageFrame
            If results.Rho < results.MinRhoMoments Then
                .OutTextRow(False)
                Dim legendText() = String.Format(My.Resources.InputRessource.MinimumMomentsEC2, results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm.Value(Linear.cm), results.MinRhoMomentsY, results.MinRhoMomentsY * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For i As Integer = 0 To legendText.Length - 1
                    .OutTextRowf(g, legendText(i))
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' The number of stud rail combinations per column and the number of columns.
    ''' </summary>
    Protected Sub PrintElementsBetween(ByRef g As Graphics, results As SOLRITO.Contracts.Calculation.IDefaultResult)
        With PageFrame
            .LineRow(g)
            .OutTextRow(g, My.Resources.InputRessource.NumberOfCombinationsPerColumn & " = " & Pos.RailList.Count.ToString, False)
            .OutTextRowf(g, String.Format("</tab/{0}/>{1} = {2}", TabStop, My.Resources.InputRessource.NumberOfColumns, Pos.Common.Count))
        End With
    End Sub

End Class
