Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement

''' <summary>
''' Base of the SIA 262:2013 reports: the approximation level, the load increase factor, the
''' column's penetration depth, and the results of a SIA2622013CalculationResult followed by the
''' verdict and the chosen elements.
''' </summary>
Public Class SpecificPrintingSIA262_2013
    Inherits SpecificPrintingDefault

    ''' <summary>
    ''' The results, then the verdict: not realised on an error, no shear reinforcement, or the
    ''' chosen elements. Results of another type print nothing.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        Dim result = TryCast(Pos.Results, SIA2622013CalculationResult)
        If result Is Nothing Then Return
        With _PageFrame
            .OutTextRow(False)
            .OutTextRowf(g, B(My.Resources.InputRessource.Results))
            PrintCalculation(g, result)
            .OutTextRow(False)
            .LineRow(g)
            If result.ErrorID <> 0 Then
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
            ElseIf Not result.IsReinforcementRequired Then
                .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
            Else
                PrintElements(g, result)
            End If
            .LineRow(g)
        End With
    End Sub

    ''' <summary>
    ''' The check values of the result: the resistance without and, where reinforcement is
    ''' necessary, with punching shear reinforcement.
    ''' </summary>
    Protected Overridable Overloads Sub PrintCalculation(g As Graphics, result As SIA2622013CalculationResult)
        PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, V("V", "Rd,c"), String.Empty, F(result.VRdc(0), locAppMeasureUnit.PointloadUnit, True), String.Empty)
        If result.AsNecessary Then
            PrintLine(g, My.Resources.InputRessource.MaxPunchingResistanceWithPunchingShearReinforcement, V("V", "Rd,c,max"), String.Empty, F(result.VRdc(1), locAppMeasureUnit.PointloadUnit, True), String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The approximation level of the SIA 262:2013 options as "level - description".
    ''' </summary>
    Protected Sub PrintOptions(ByRef g As Graphics)
        Dim options = TryCast(Pos.Options.Current, SIA262_2013Option)
        If options Is Nothing Then Return
        Dim description As String = String.Empty
        Select Case options.ApproximationLevel
            Case 1 : description = My.Resources.InputRessource.PreDimensioning
            Case 2 : description = My.Resources.InputRessource.StandardDimensioning
            Case 3 : description = My.Resources.InputRessource.PostDimensioning
        End Select
        PrintLine(g, My.Resources.InputRessource.ApproximationLevel, String.Empty, String.Empty, $"{options.ApproximationLevel} - {description}", String.Empty)
    End Sub

    ''' <summary>
    ''' The factor that increases the static load.
    ''' </summary>
    Protected Overridable Sub PrintLoadIncrease(g As Graphics)
        PrintLine(g, My.Resources.InputRessource.LoadIncInfluencingFactor, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, Pos.Loads.StaticLoad.LoadIncreasePercent.ToString("0.00"), String.Empty)
    End Sub

    ''' <summary>
    ''' The column rows, then its penetration depth into the slab.
    ''' </summary>
    Protected Overrides Sub PrintColumn(ByRef g As Graphics)
        MyBase.PrintColumn(g)
        PrintColumnPenetrationDepth(g)
    End Sub

    Protected Overridable Sub PrintColumnPenetrationDepth(ByRef g As Graphics)
        PrintLine(g, My.Resources.InputRessource.ColumnPenetrationDepth, locVarNameService.Items("Column.PenetrationDepth").Name, locVarNameService.Items("Column.PenetrationDepth").Index,
                  Pos.Geometry.Column.PenetrationDepth(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)), locAppMeasureUnit.MainLinearUnit.Symbol)
    End Sub

    ''' <summary>
    ''' The number format the application uses for the unit.
    ''' </summary>
    Protected Function MeasureUnitFormat(unit As MeasurementUnit) As String
        Return locAppMeasureUnit.Format(unit)
    End Function

End Class
