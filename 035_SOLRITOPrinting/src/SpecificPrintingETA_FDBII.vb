Imports Pririra.Contracts

''' <summary>
''' Base of the long ETA reports of slabs with lattice girders (FDB), whose results come from the
''' lattice girder calculation (Pririra IETAResults): the check at the control perimeter and at the
''' outer perimeter; the national variants add their loads, the seismic checks and the limits.
''' </summary>
Public Class SpecificPrintingETA_FDBII
    Inherits SpecificPrintingETA

    ''' <summary>
    ''' The lattice girder result, or the static part of a result with a seismic load case.
    ''' </summary>
    Protected Shadows Function GetStaticResults() As IETAResults
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing Then
            If TypeOf Pos.Results Is IETAResults Then Return DirectCast(Pos.Results, IETAResults)
            If TypeOf Pos.Results Is IETADResults Then Return DirectCast(Pos.Results, IETADResults).StaticResults
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The seismic part of a result with a seismic load case; Nothing for anything else.
    ''' </summary>
    Protected Shadows Function GetSeismicResults() As IETAResults
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is IETADResults Then
            Return DirectCast(Pos.Results, IETADResults).SeismicResults
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The control perimeter, then the outer perimeter; a failed or finished inner check ends
    ''' the report.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        Dim results = GetStaticResults()
        If results Is Nothing Then Return
        _PageFrame.OutTextRow(False)
        If Not printInnerPerimeterCalculation(g, results) Then Return
        printOuterPerimeterCalculation(g, results)
    End Sub

    ''' <summary>
    ''' u_crit, V_Rd,c and, with reinforcement, V_Rd,max against V_Ed·β. Returns True only when
    ''' reinforcement is required and the check holds.
    ''' </summary>
    Protected Overridable Overloads Function printInnerPerimeterCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
        Dim unit = locAppMeasureUnit.PointloadUnit
        Dim loadText = $"{V(results.VEd_x_BetaFactor, unit, True)} = {V("V", "Ed")}{Dot}{S("b")}"
        With _PageFrame
            .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", UIndex))
            PrintLine(g, V("u", UIndex), String.Empty, V(results.ucrit, locAppMeasureUnit.MainLinearUnit, True), True)
            PrintLine(g, $"{V("V", "Rd,c")} = {V(results.VRdc, unit, True)}", GetCompareChar(results.VRdc, results.VEd_x_BetaFactor), loadText)
            If results.IsReinforcementRequired Then
                PrintLine(g, $"V</bot/Rd,max/> = {V(results.VRdc_max, unit, True)}", GetCompareChar(results.VRdc_max, results.VEd_x_BetaFactor), loadText)
            End If
            If Not results.IsReinforcementRequired And results.ErrorID = 0 Then
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                .LineRow(g)
                Return False
            End If
            If results.VEd_x_BetaFactor > results.VRdc_max Or results.ErrorID <> 0 Then
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Required against provided outer perimeter and length, β_red and V_Rd,c,out against
    ''' V_Ed·β_red.
    ''' </summary>
    Protected Overridable Overloads Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As IETAResults)
        Dim unit = locAppMeasureUnit.PointloadUnit
        Dim load = Pos.Loads.StaticLoad.VEd(unit) * results.BetaRed
        With _PageFrame
            .OutTextRow(False)
            .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeter) & V(" u", "out"))
            PrintUReq(g, results.OuterPerimeter)
            .OutTextRow(False)
            PrintLsReq(g, results.OuterPerimeter)
            PrintBetaRed(g, results)
            PrintLine(g, $"{V("V", "Rd,c,out")} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, unit, True)}", GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, load), $"{V(load, unit, True)} = {V("V", "Ed")}{Dot}</sym/b/></bot/red/>")
            .OutTextRow(False)
        End With
    End Sub

    ''' <summary>
    ''' The reduced load increase factor β_red of the outer perimeter.
    ''' </summary>
    Protected Overloads Sub PrintBetaRed(ByRef g As Graphics, results As IETAResults)
        PrintLine(g, "</sym/b/></bot/red/>", String.Empty, results.BetaRed.ToString("0.00"), True)
    End Sub

End Class
