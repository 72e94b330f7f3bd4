Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement

''' <summary>
''' The long report of a calculation to the ETA (ETA-12/0454): the limits of the reinforcement
''' ratio, the check at the control perimeter, the outer perimeter, the chosen elements and their
''' resistance. The national variants override single sections.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETA", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingETA
    Inherits SpecificPrintingEC2

    ''' <summary>
    ''' Index of the control perimeter u: "1" for suspended slabs; a national variant empties it
    ''' for footings and slabs on ground.
    ''' </summary>
    Protected UIndex As String = "1"

    ''' <summary>
    ''' The ETA result, or the static part of an ETAD result; Nothing for anything else.
    ''' </summary>
    Protected Function GetStaticResults() As ETACalculationResult
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing Then
            If TypeOf Pos.Results Is ETACalculationResult Then Return DirectCast(Pos.Results, ETACalculationResult)
            If TypeOf Pos.Results Is ETADCalculationResult Then Return CType(CType(Pos.Results, ETADCalculationResult).StaticResults, ETACalculationResult)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The seismic part of an ETAD result; Nothing for anything else.
    ''' </summary>
    Protected Function GetSeismicResults() As ETACalculationResult
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is ETADCalculationResult Then
            Return CType(CType(Pos.Results, ETADCalculationResult).SeismicResults, ETACalculationResult)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Order of the report: maximum and minimum reinforcement ratio, the control perimeter, the
    ''' outer perimeter, the chosen elements with their resistance and spacing, the quality marks.
    ''' A failed or finished step ends the report.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        Dim results = GetStaticResults()
        If results Is Nothing Then Return

        With _PageFrame
            If Math.Round(results.MaxRho, 2) < results.Rho - 0.0001 Then
                .OutTextRow(False)
                .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, results.Rho, results.MaxRho))
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
                Return
            End If
            If PrintRoh_LT_MinRoh(g, results) Then Return

            .OutTextRow(False)
            If Not printInnerPerimeterCalculation(g, results) Then Return
            printOuterPerimeterCalculation(g, results)

            ' The element block is kept on one page.
            If .RowDistanceToPageEnd < 6 Then .NewPage()
            .LineRow(g)
            PrintElements(g, results)
            PrintElementsBetween(g, results)
            .OutTextRow(False)
            PrintVRdSy(g, results)
            PrintElementMargin(g, results)
            PrintQualityMarks(g, Page, results.IsReinforcementRequired)
        End With
    End Sub

    ''' <summary>
    ''' The check at the control perimeter u1: V_Rd,c against V_Ed·β and, with reinforcement,
    ''' V_Rd,max against V_Ed·β. Returns True only when reinforcement is required and the check
    ''' holds, so that the outer perimeter follows; otherwise it prints the verdict and returns
    ''' False.
    ''' </summary>
    Protected Overridable Function printInnerPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult) As Boolean
        Dim unit = locAppMeasureUnit.PointloadUnit
        Dim load = Pos.Loads.StaticLoad.VEd(unit) * results.BetaFactor
        Dim loadText = $"{V(load, unit, True)} = {V("V", "Ed")}{Dot}{S("b")}"

        With _PageFrame
            .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", UIndex))
            If results.PerimeterType <> results.InnerPerimeter.PerimeterType Then
                .OutTextRowf(g, GetFormatCalculatedAsPerimeterTypeString(results.InnerPerimeter.PerimeterType))
            End If
            If results.InnerPerimeter.ls_ACrit > 0.1 Then
                PrintLine(g, $"{My.Resources.InputRessource.DistanceToTheControlPerimeter} a</bot/crit/>", String.Empty, V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
                PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>", String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
                PrintLine(g, String.Format(V("u", UIndex) & " ({0})", V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)), String.Empty, V(results.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
            Else
                PrintLine(g, V("u", UIndex), String.Empty, V(results.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
            End If
            PrintLine(g, "k", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", results.Kappa.ToString("0.00"), True)
            PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
            PrintLine(g, V("v", "Rd,c,1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            PrintLine(g, V("v", "Rd,c,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}", V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            ' The soil pressure below the control perimeter relieves the load: the resistance
            ' shown is V_Rd,c plus that relief.
            PrintLine(g, $"{V("V", "Rd,c")}+ </SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d = {V(results.InnerPerimeter.VRdcAddDeltaVEd, unit, True)}", GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, load), loadText)

            If results.IsReinforcementRequired Then
                ' To the ETA itself the resistance at the column perimeter u0 may limit the load
                ' that needs no reinforcement.
                If Pos.Common.DesignCode = "ETA" AndAlso results.VRdmax_u0 < load AndAlso results.VRdCt >= results.VEdBetaFactor Then
                    .OutTextRow(False)
                    .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.ThePunchingShearResistanceWithoutShearRein, results.VRdmax_u0.ToString(locAppMeasureUnit.Format(unit)), unit.Symbol))
                    .OutTextRow(False)
                End If
                PrintLine(g, $"V</bot/Rd,max/> = {V(results.VRdMaxHDB, unit, True)}", GetCompareChar(results.VRdMaxHDB, load), loadText)
            End If

            If Not results.IsReinforcementRequired And results.ErrorID = 0 Then
                If Pos.Common.DesignCode = "ETA" Then
                    .OutTextRow(False)
                    .OutTextMultiRowf(g, My.Resources.InputRessource.MaximumAllowedPunchingShearWebCrushingLimi)
                    PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString($"{locAppMeasureUnit.Format(unit)} {unit.Symbol}"), True)
                End If
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                .LineRow(g)
                Return False
            End If

            If load > results.VRdMaxHDB Or results.ErrorID <> 0 Then
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
                PrintErrors(g, results)
                Return False
            End If

            If results.IsDynamicsCalculated Then
                .OutTextRow(False)
                PrintDynLoadUCrit(g, results)
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' The outer perimeter u_out with V_Ed·β_red: required against provided perimeter and
    ''' length, β_red and V_Rd,c,out. Error 1020 (the reinforced zone would be too long) ends it
    ''' after its message.
    ''' </summary>
    Protected Overridable Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult)
        Dim unit = locAppMeasureUnit.PointloadUnit
        Dim load = Pos.Loads.StaticLoad.VEd(unit) * results.BetaRed

        With _PageFrame
            .OutTextRow(False)
            .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeter) & V(" u", "out"))
            If results.ErrorID = 1020 Then
                .OutTextRow(False)
                .OutTextRow(g, String.Format(My.Resources.InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 5.5))
                Exit Sub
            End If
            If results.IsUaRequired Then
                PrintUReq(g, results.OuterPerimeter)
                If results.PerimeterType = results.OuterPerimeter.PerimeterType Then
                    .OutTextRow(False)
                Else
                    .OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(results.OuterPerimeter.PerimeterType))
                End If
                PrintLsReq(g, results.OuterPerimeter)
                PrintBetaRed(g, results)
                PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,out,1")), "C", "Rd,c,out", results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
                PrintLine(g, V("v", "Rd,c,out,1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                PrintLine(g, V("v", "Rd,c,out,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}", V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                PrintLine(g, $"{V("V", "Rd,c,out")} = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, unit, True)}",
                          GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, load),
                          $"{V(load, unit, True)} = {V("V", "Ed")}{Dot}</sym/b/></bot/red/>")
            Else
                .OutTextRow(False)
                .OutTextRow(g, My.Resources.InputRessource.NoProofOutsideRequired)
            End If
            If results.IsDynamicsCalculated Then
                .OutTextRow(False)
                PrintDynLoadUA(g, results)
            End If
            .OutTextRow(False)
        End With
    End Sub

    ''' <summary>
    ''' β_red = max{β / (1.2 + β·l_s/(k·d)); β_red,min} with k = 20 for edge and re-entrant cases
    ''' 2, 3, 6, k = 15 for corner cases 4, 7 and k = 40 otherwise; the value is BetaRed of the
    ''' results.
    ''' </summary>
    Protected Sub PrintBetaRed(ByRef g As Graphics, results As ETACalculationResult)
        Dim k As Integer = 40
        Select Case Pos.Common.UnitCase
            Case 2, 3, 6 : k = 20
            Case 4, 7 : k = 15
        End Select
        PrintLine(g, "</sym/b/></bot/red/>", $"</ITA/max/> {{ </sym/b/> / ({1.2:0.0} + </sym/b/>{Dot}l</bot/s, prov/>/({k}{Dot}d)) ; </sym/b/></bot/red,min/> }}", results.BetaRed.ToString("0.00"), True)
    End Sub

    ''' <summary>
    ''' Fatigue check at the control perimeter: β·V_Ed,max/V_Rd,c against the allowed ratio, both
    ''' rounded to the two printed decimals.
    ''' </summary>
    Protected Sub PrintDynLoadUCrit(ByRef g As Graphics, ByRef results As ETACalculationResult)
        Dim sign = GetCompareChar(Math.Round(results.DynUCritValue1, 2), Math.Round(results.DynUCritValue2, 2))
        _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheControlPerimeter))
        PrintLine(g, $"</sym/b/>{Dot}V</bot/Ed,max/>/V</bot/Rd,c/> = {results.DynUCritValue1:0.00}", sign,
                  $"{results.DynUCritValue2:0.00} = </ITA/min/> {{ {0.5:0.0} + {0.45:0.00}{Dot}</sym/b/>{Dot}V</bot/Ed,min/> / V</bot/Rd,c/> ; {0.9:0.0} }}")
        If sign = ">"c Then
            _PageFrame.OutTextRow(g, My.Resources.InputRessource.PunchingShearReinforcementRequiredForFatigueVerification)
        Else
            _PageFrame.OutTextRow(g, My.Resources.InputRessource.NonStructuralPunchingShearReinforcementDueToFatigue)
        End If
    End Sub

    ''' <summary>
    ''' Fatigue check at the outer perimeter with β_dyn,red.
    ''' </summary>
    Protected Sub PrintDynLoadUA(ByRef g As Graphics, ByRef results As ETACalculationResult)
        Dim sign = GetCompareChar(Math.Round(results.DynUaValue1, 2), Math.Round(results.DynUaValue2, 2))
        _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheOuterPerimeter))
        PrintLine(g, $"</sym/b/></bot/dyn, red/>{Dot}V</bot/Ed,max/> / V</bot/Rd,c,out/> = {results.DynUaValue1:0.00}", sign,
                  $"{results.DynUaValue2:0.00} = </ITA/min/> {{ {0.5:0.0} + {0.45:0.00}{Dot}</sym/b/></bot/dyn, red/>{Dot}V</bot/Ed,min/> / V</bot/Rd,c,out/> ; {0.9:0.0} }}")
    End Sub

    ''' <summary>
    ''' The minimum reinforcement ratios: that of NA 9.3.1.1 first, then that of the minimum
    ''' moments. Either one below Rho prints its required ratios and the not-realised notice and
    ''' returns True, which ends the report.
    ''' </summary>
    Protected Overridable Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean
        If PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then Return True
        If Math.Round(results.MinRhoMoments, 2) > results.Rho + 0.0001 Then
            PrintComment10529(g, results)
            With _PageFrame
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
            End With
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Layers without shear reinforcement whose ratio stays below the minimum of NA 9.3.1.1. The
    ''' results must be ETA results.
    ''' </summary>
    Protected Overridable Function PrintRoh_LT_MinRoh_NA9_3_1_1(g As Graphics, results As IReinforcementRatioResult) As Boolean
        Dim etaResults = DirectCast(results, ETACalculationResult)
        If Math.Round(etaResults.MinRho_NA9_3_1_1, 2) > results.Rho + 0.0001 Then
            With _PageFrame
                .OutTextRow(False)
                Dim rows() = String.Format(My.Resources.InputRessource.ForCoveringMminimumReinforementNA9_3_1_1, etaResults.MinRho_NA9_3_1_1, etaResults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm), etaResults.MinRho_NA9_3_1_1, etaResults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For Each row As String In rows
                    .OutTextRowf(g, row)
                Next
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
            End With
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The reinforcement against progressive collapse of DIN EN 1992-1-1/NA 9.4.1: A_s = V_Ed /
    ''' f_yk with f_yk = 500 N/mm², in cm².
    ''' </summary>
    Protected Sub PrintFailureReinforcement(ByRef g As Graphics)
        With _PageFrame
            .OutTextRow(False)
            .OutTextRowf(g, U(My.Resources.InputRessource.ForTheTheFailureReinforcementDINEN199211NA))
            .OutTextRowf(g, $"A</bot/s/> = V</bot/Ed/> / f</bot/yk/> = {Pos.Loads.StaticLoad.VEd(Pointload.N) / 500 / 100:0.0} cm²")
            .OutTextMultiRowf(g, My.Resources.InputRessource.SecuringAgainstTotalCollapseHasToConsistsOfAtLeast4Bars)
        End With
    End Sub

    ''' <summary>
    ''' The resistance V_Rd,HDS of the chosen steel shear head against V_Ed·β.
    ''' </summary>
    Protected Sub PrintVRdHDS(ByRef g As Graphics, results As ETACalculationResult)
        Dim unit = locAppMeasureUnit.PointloadUnit
        Dim load = Pos.Loads.StaticLoad.VEd(unit) * results.BetaFactor
        PrintLine(g, $"V</bot/Rd,HDS/> = {V(results.VRd_HDS, unit, True)}", GetCompareChar(results.VRd_HDS, load), $"{V(load, unit, True)} = {V("V", "Ed")}{Dot}{S("b")}")
    End Sub

    ''' <summary>
    ''' The bent-up bars that carry the load of the steel shear head into the slab: required area
    ''' and inclination.
    ''' </summary>
    Protected Sub PrintSupportingSteelShearHead(ByRef g As Graphics, results As ETACalculationResult)
        With _PageFrame
            .OutTextRow(False)
            .OutTextRowf(g, U(My.Resources.InputRessource.SupportingTheSteelHead))
            .OutTextMultiRowf(g, My.Resources.InputRessource.InclinedBarsThatCrossTheLoadIntroductionSurfaceOfTheSteelShearHead)
            PrintLine(g, My.Resources.InputRessource.BentUpBarsCrossLoadingAreaOfSteel, "A", "sw,bu-bars,req", $"{results.Asw_bu_bars_req:0.0}", "cm²")
            PrintLine(g, My.Resources.InputRessource.InclinationAgainstSlabLevel, "</SYM/a/>", String.Empty, $"{results.Alpha_BentUpBars:0}°", String.Empty)
        End With
    End Sub

    ''' <summary>
    ''' In a German culture, when reinforcement is required, the quality standards of the product
    ''' with their marks beside the text; the block moves to a new page when fewer than five rows
    ''' are left.
    ''' </summary>
    Protected Sub PrintQualityMarks(g As Graphics, Page As Integer, isReinforcementRequired As Boolean)
        With _PageFrame
            If isReinforcementRequired And Threading.Thread.CurrentThread.CurrentCulture.Name.Contains("de-") Then
                Dim p As New Point(CInt(.Current.X), CInt(.Current.Y))
                If .RowDistanceToPageEnd < 5 Then
                    .NewPage()
                    p.Y = CInt(.Current.Y - .HeightRow)
                Else
                    .OutTextRow(False)
                End If
                .OutTextRow(g, "Das in der Statik berechnete Produkt der Dalnono GmbH")
                p.X = CInt(.Current.X) + 15
                .OutTextRow(g, "beinhaltet die folgenden Qualitätststandards:")
                If .Page = .PageOfRow(.Row) Then
                    For Each mark In {My.Resources.Resources.UZ_HDB_300, My.Resources.Resources.UZ_HDB264_300, My.Resources.Resources.RAL_6582}
                        g.DrawImage(mark, New RectangleF(p.X, p.Y, 10, 10 * mark.Height / mark.Width))
                        p.X += 15
                    Next
                End If
                .SetRowAtCurrentY(p.Y + 20)
            End If
        End With
    End Sub

    ''' <summary>
    ''' True when a slab edge at the column is inclined: the edge e for unit cases 2 and 6, the
    ''' edge c for case 3, either for the corner cases 4 and 7.
    ''' </summary>
    Protected Function CheckMarginAngle() As Boolean
        With Pos.Geometry.Column
            Select Case Pos.Common.UnitCase
                Case 2, 6 : Return .e_Angle(Degree.DEG) <> 0
                Case 3 : Return .c_Angle(Degree.DEG) <> 0
                Case 4, 7 : Return .e_Angle(Degree.DEG) <> 0 OrElse .c_Angle(Degree.DEG) <> 0
            End Select
        End With
        Return False
    End Function

End Class
