Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement

<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAD", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingETAD
    Inherits SpecificPrintingETA

    ''' <summary>
    ''' Suffix appended to variable indices and labels of every seismic row. If the registered index
    ''' of a variable were "Ed", the seismic row would show "Ed,E". Because it is only concatenated,
    ''' changing it changes all seismic labels in this class at once.
    ''' </summary>
    Private _seismicAddon As String = ",E"

    ''' <summary>
    ''' Prints the load block in a fixed order: static punching load, optional dynamic min/max,
    ''' static and dynamic load-increase factors, then soil pressure and punching area for the
    ''' slab-on-ground types, and finally the seismic loads. The two lambdas keep the two
    ''' soil-pressure variants local, and each is called only from the slab-type branch further
    ''' down.
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)
        Dim PrintSoilPressure = Sub(ByRef graphic As Graphics)
                                    ' σ0 is read in the current distributed-load unit and
                                    ' formatted with that same unit's format, so the number
                                    ' matches the symbol taken on the next line.
                                    Dim locSoilValue = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                                    Dim locSoilUnit = locAppMeasureUnit.DistributedloadUnit.Symbol
                                    PrintLine(graphic, My.Resources.InputRessource.SoilPressure, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, locSoilValue, locSoilUnit)
                                End Sub

        ' This variant prints a value computed by the calculation rather than the input σ0, and it
        ' is used only for a single foundation whose σ0 is automatic.
        Dim PrintSoilPressureETAD = Sub(ByRef graphic As Graphics)
                                        ' Printed only when the results are an
                                        ' ETADCalculationResult; otherwise the single-foundation branch
                                        ' with automatic σ0 prints no soil-pressure line at all.
                                        ' The label shows the mean pressure VEd/(LX·LY), e.g. 500
                                        ' kN over 5 m × 4 m gives 25 kN/m².
                                        If Not Pos.Results Is Nothing AndAlso TypeOf Pos.Results Is ETADCalculationResult Then
                                            ' The value comes from the static results, not from
                                            ' the input σ0, so it reflects the load and slab size
                                            ' used in the calculation.
                                            Dim locSoilValue = GetStaticResults.VEdDivAF.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                                            Dim locSoilUnit = locAppMeasureUnit.DistributedloadUnit.Symbol
                                            ' Builds the label text: the soil-pressure resource
                                            ' followed by "(VEd/(LX·LY))", with each variable name
                                            ' and index looked up in the variable-name service so
                                            ' that the symbols match the rest of the report.
                                            Dim seminope = $"{My.Resources.InputRessource.SoilPressure} ({V(locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index)}/({V(locVarNameService.Items("Slab.LX").Name, locVarNameService.Items("Slab.LX").Index)}{Dot}{V(locVarNameService.Items("Slab.LY").Name, locVarNameService.Items("Slab.LY").Index)}))"
                                            ' The derived value is printed under σ0's own name and
                                            ' index, so in the report it takes the place of the
                                            ' input σ0.
                                            PrintLine(graphic, seminope, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, locSoilValue, locSoilUnit)
                                        End If
                                    End Sub

        ' The static punching load VEd is converted to the current point-load unit and formatted
        ' with that unit's format string.
        Dim locValue = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        Dim locUnit = locAppMeasureUnit.PointloadUnit.Symbol
        PrintLine(g, My.Resources.InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, locValue, locUnit)
        ' With no static results yet, the dynamic min/max row is skipped; the load-increase rows
        ' below are still printed.
        Dim locCalculationResult = GetStaticResults()
        If Not locCalculationResult Is Nothing Then
            If locCalculationResult.IsDynamicsCalculated Then
                ' Both bounds share one value cell, formatted as "min / max", for example "120.0 /
                ' 340.0" when VEdMin is 120 and VEdMax is 340 in the chosen unit.
                locValue = $"{Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))} / {Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))}"
                ' The dynamic row reuses VEd's name and appends ",dyn" to its index, so it needs
                ' no separate entry in the variable-name service.
                PrintLine(g, $"{My.Resources.InputRessource.DynLoad} (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name, $"{locVarNameService.Items("StaticLoad.VEd").Index},dyn", locValue, locUnit)
            End If
        End If
        ' The stored percentage becomes a multiplier: 15 gives 1 + 15/100 = 1.15, printed "1.15".
        ' The unit is cleared because the factor is dimensionless.
        locValue = (1.00 + (Pos.Loads.StaticLoad.LoadIncreasePercent / 100)).ToString("0.00")
        locUnit = String.Empty
        PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, locValue, locUnit)
        ' The dynamic increase factor is printed only when the dynamic maximum, read in newtons,
        ' exceeds 0.001, i.e. a dynamic load is actually present. This test is independent of
        ' IsDynamicsCalculated above.
        If Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 0.001 Then
            locValue = (1.00 + (Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100)).ToString("0.00")
            locUnit = String.Empty
            PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, locValue, locUnit)
        End If
        ' Soil pressure and punching area are printed only for the two slab-on-ground types; other
        ' slab types get neither line. For a single foundation with automatic σ0, the derived value replaces
        ' the input value.
        If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate) Then
            PrintSoilPressure(g)
            PrintPunchingArea(g)
        ElseIf (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation) Then
            ' An automatic σ0 prints the derived mean pressure from the results; otherwise the
            ' entered σ0 is printed, as for a ground slab.
            If Pos.Loads.StaticLoad.IsSigma0Auto Then
                PrintSoilPressureETAD(g)
            Else
                PrintSoilPressure(g)
            End If
            PrintPunchingArea(g)
        End If
        ' The seismic load block is printed only for loads flagged IsLoadDin4149; without it the
        ' method ends after the static rows.
        If Pos.Loads.StaticLoad.IsLoadDin4149 Then
            PageFrame.OutTextRow(g, My.Resources.InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)
            Dim locEtaResult = GetSeismicResults()
            ' The seismic punching force is read through its Value accessor in the point-load unit
            ' and formatted like the static VEd.
            locValue = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
            locUnit = locAppMeasureUnit.PointloadUnit.Symbol
            ' The label joins the piercing-load and seismic resource strings, and the index is
            ' VEd's index plus ",E", so the row mirrors the static VEd row above.
            PrintLine(g, $"{My.Resources.InputRessource.PiercingLoad} {My.Resources.InputRessource.Seismic}", locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index & _seismicAddon, locValue, locUnit)
            ' Seismic soil pressure follows the static rule: ground slabs always, single foundations only when
            ' σ0 is not automatic.
            If Pos.Geometry.Slab.SlabType.Equals(EnumDictionary.SlabTyp.BottomPlate) Or (Pos.Geometry.Slab.SlabType.Equals(EnumDictionary.SlabTyp.SingleFoundation) And Not Pos.Loads.StaticLoad.IsSigma0Auto) Then
                ' The seismic soil pressure is read in the distributed-load unit and printed under
                ' σ0's name with the ",E" index suffix.
                locValue = Pos.Loads.StaticLoad.Sigma0Earthquake(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                locUnit = locAppMeasureUnit.DistributedloadUnit.Symbol
                PrintLine(g, $"{My.Resources.InputRessource.SoilPressure} {My.Resources.InputRessource.Seismic}", locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index & _seismicAddon, locValue, locUnit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints the punching check at the inner (control) perimeter: the static pass first, then,
    ''' under IsLoadDin4149, the same check with seismic results. staticResultIsOk is reused to
    ''' carry the combined outcome, so a seismic failure also makes the method return False and
    ''' prints the failure box once at the end.
    ''' </summary>
    Protected Overrides Function printInnerPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult) As Boolean
        Dim retVal As Boolean
        Dim staticResultIsOk As Boolean

        ' Must run first: it prints the static rows and sets UIndex, which the seismic u rows
        ' below append ",E" to.
        staticResultIsOk = printInnerPerimeterCalculationStatic(g, results)
        ' The static pass returns False both on failure and when no reinforcement is needed but no
        ' seismic results exist. If seismic results exist, this block is always entered so the
        ' seismic rows can print.
        If staticResultIsOk OrElse GetSeismicResults() IsNot Nothing Then
            ' Blank row separating the static rows from the seismic rows.
            PageFrame.OutTextRow(False)
            With PageFrame
                If Pos.Loads.StaticLoad.IsLoadDin4149 Then
                    Dim locEtaResult = GetSeismicResults()
                    Dim locComparer As Char = " "
                    Dim locNominator As String = String.Empty
                    Dim locDenominator As String = String.Empty
                    ' Seismic design load = seismic punching force × the seismic result's
                    ' BetaFactor, e.g. 400 kN × 1.10 = 440 kN. It is the value compared against
                    ' VRdMaxHDB further down.
                    Dim locCurrentLoad = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * locEtaResult.BetaFactor
                    .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeterSeismic))

                    ' The same 0.1 threshold as the static pass: above it the critical distance,
                    ' the area inside the critical perimeter and u at that distance are printed;
                    ' otherwise only u1.
                    If locEtaResult.InnerPerimeter.ls_ACrit > 0.1 Then
                        Dim iterativeText As String = String.Empty
                        ' The note after the critical distance is added only for a ground slab;
                        ' single foundations and other slab types get no suffix.
                        If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
                            If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                                iterativeText = $" ({My.Resources.InputRessource.Iterative})"
                            Else
                                ' The interpolated literal 1 with format "0.0" always yields "
                                ' (1.0 d)", i.e. the critical distance taken as one times d.
                                iterativeText = $" ({1:0.0} d)"
                            End If
                        End If
                        ' The critical distance is printed with the main linear unit and followed
                        ' by the iterative or "1.0 d" note built above.
                        PrintLine(g, $"{My.Resources.InputRessource.DistanceToTheControlPerimeter} a</bot/crit/>{_seismicAddon}", String.Empty, $"{V(locEtaResult.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)}{iterativeText}", True)
                        PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>{_seismicAddon}", String.Empty, V(locEtaResult.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
                        ' The label shows u followed by the critical distance in parentheses and
                        ' then ",E", e.g. "u (0.35 m),E", and the value is the perimeter length at
                        ' that distance.
                        PrintLine(g, String.Format(V("u", UIndex) & " ({0})" & _seismicAddon, V(locEtaResult.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)), String.Empty, V(locEtaResult.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
                    Else
                        ' UIndex still holds what the static pass set, so the index becomes "1,E"
                        ' for suspended slabs and ",E" for ground slabs and single foundations.
                        PrintLine(g, V("u", UIndex & _seismicAddon), String.Empty, V(locEtaResult.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
                    End If

                    ' The VRd,max comparison is printed only when the seismic result requires
                    ' shear reinforcement; the failure test after this block runs either way.
                    If locEtaResult.IsReinforcementRequired Then
                        ' Default comparison pair; both ground-slab cases overwrite it below with
                        ' the seismic design load, so only Case Else keeps VEdBetaFactor.
                        locComparer = GetCompareChar(locEtaResult.VRdMaxHDB, locEtaResult.VEdBetaFactor)
                        ' isReact is only the multiplier written into the formula text; the
                        ' compared number is VRdMaxHDB from the results.
                        Dim isReact As Double = 1.96
                        If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate OrElse Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation) Then
                            isReact = 1.5
                        End If
                        ' This block runs only under IsLoadDin4149, so the cap always applies
                        ' here: 1.96 and 1.5 both become 1.4, printed as "1.4" or "1.40".
                        If Pos.Loads.StaticLoad.IsLoadDin4149 Then isReact = Math.Min(isReact, 1.4)

                        ' Each case builds the text of the resistance side; the value at its end
                        ' is VRdMaxHDB from the seismic result in all three cases.
                        Select Case Pos.Geometry.Slab.SlabType
                            Case EnumDictionary.SlabTyp.BottomPlate
                                ' Under ETAD a ground slab gets an extra prefactor row with the
                                ' fixed value 0.12, formatted "0.00"; the resource text receives
                                ' the two symbols as its format arguments.
                                If Pos.Common.DesignCode = "ETAD" Then
                                    PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max,E/>", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
                                End If
                                locComparer = GetCompareChar(locEtaResult.VRdMaxHDB, locCurrentLoad)
                                ' The iterative option prints the full A_crit·σ0 soil term;
                                ' without it the term carries an explicit factor 0.5 in the text.
                                If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                                    locNominator = String.Format($"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                Else
                                    locNominator = String.Format($"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                End If
                            Case EnumDictionary.SlabTyp.SingleFoundation
                                ' For a single foundation the prefactor line is added only when the shear
                                ' slenderness exceeds 2.
                                If Pos.Common.DesignCode = "ETAD" And locEtaResult.ShearSlenderness > 2 Then
                                    PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max/>" & _seismicAddon, "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
                                End If
                                locComparer = GetCompareChar(locEtaResult.VRdMaxHDB, locCurrentLoad)
                                If Pos.Loads.StaticLoad.IsSigma0Auto Then
                                    ' With automatic σ0 there is no separate soil term: the text
                                    ' shows VRd,c divided by (1 − A_crit/A).
                                    locNominator = String.Format($"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}({V("V", "Rd,c")}/ (1 − A</BOT/crit/>/A)) = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                Else
                                    locNominator = String.Format($"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                End If
                            Case Else
                                ' The rescaled form appears only under ETAD when the two
                                ' prefactors differ by more than 0.0001; equal prefactors fall
                                ' through to the plain isReact·VRd,c text.
                                If (Pos.Common.DesignCode = "ETAD") AndAlso (Math.Abs(locEtaResult.InnerPerimeter.CRdc - locEtaResult.InnerPerimeter.CRdc_VRdMax) > 0.0001) Then
                                    ' The middle value rescales VRd,c to the other prefactor: VRdc
                                    ' / CRdc × CRdc_VRdMax, e.g. 300 kN / 0.18 × 0.15 = 250 kN. It
                                    ' relies on CRdc being non-zero, since a Double division by
                                    ' zero gives Infinity or NaN.
                                    locNominator = String.Format($"V</bot/Rd,max,E/> = {Format$(isReact, "0.0#")}{Dot}{V("V", "Rd,c,ETA")} = {Format$(isReact, "0.0#")}{Dot}{V(locEtaResult.InnerPerimeter.VRdc / locEtaResult.InnerPerimeter.CRdc * locEtaResult.InnerPerimeter.CRdc_VRdMax, locAppMeasureUnit.PointloadUnit, True)} = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                Else
                                    locNominator = String.Format($"V</bot/Rd,max,E/> = {Format$(isReact, "0.0#")}{Dot}{V("V", "Rd,c")} = {V(locEtaResult.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                                End If
                        End Select
                        ' The load side reads "value = VEd,E·β", with the value being the seismic
                        ' design load computed above.
                        locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{S("b")}")
                        ' This note is printed only for the "ETA" code, when VRdmax_u0 is below β
                        ' times the seismic force while VRdCt still covers VEdBetaFactor; under
                        ' ETAD it never appears.
                        If ((Pos.Common.DesignCode = "ETA") AndAlso (locEtaResult.VRdmax_u0 < locEtaResult.BetaFactor * Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit))) And (locEtaResult.VRdCt >= locEtaResult.VEdBetaFactor) Then
                            .OutTextRow(False)
                            .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.ThePunchingShearResistanceWithoutShearRein,
                                                               locEtaResult.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)),
                                                               locAppMeasureUnit.PointloadUnit.Symbol))
                            .OutTextRow(False)
                        End If
                        ' Prints the resistance formula, comparison character and load side as one
                        ' row.
                        PrintLine(g, locNominator, locComparer, locDenominator)
                    End If
                    ' Runs whether or not reinforcement was required: exceeding VRdMaxHDB or any
                    ' non-zero ErrorID marks the whole proof as failed.
                    If (locCurrentLoad > locEtaResult.VRdMaxHDB) Or (locEtaResult.ErrorID <> 0) Then
                        staticResultIsOk = False
                    End If
                End If
                ' A failed static or seismic proof ends with the framed "not realised" message and
                ' the static error list; the static pass skipped this box when seismic results
                ' existed, so it is printed only once.
                If Not staticResultIsOk Then
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    ' The error list is taken from the static results argument, also when only the
                    ' seismic check failed.
                    PrintErrors(g, results)
                    retVal = False
                    Exit Function
                End If
            End With
            ' Reached only when the combined outcome is still OK, so this returns True, or the
            ' static value when the seismic block was skipped.
            retVal = staticResultIsOk
        Else
            ' Reached with a failed static pass, or with no reinforcement needed and no seismic
            ' results. Under ETAD without a steel shear head the failure reinforcement is printed
            ' here, and the method returns False in both cases.
            If Pos.Common.DesignCode = "ETAD" And Not results.WithSteelShearHead Then PrintFailureReinforcement(g)
            retVal = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Prints the static inner-perimeter check and returns True only when reinforcement is required
    ''' and the load stays within VRdMaxHDB. When no reinforcement is needed, it returns whether
    ''' seismic results exist, which steers the caller's branch.
    ''' </summary>
    Private Function printInnerPerimeterCalculationStatic(ByRef g As Graphics, results As ETACalculationResult) As Boolean
        Dim retVal As Boolean
        Dim locComparer As Char = " "
        Dim locNominator As String = String.Empty
        Dim locDenominator As String = String.Empty

        With PageFrame
            ' UIndex is a shared field, not a local. The seismic block in
            ' printInnerPerimeterCalculation prints u with it, so this static pass must run first.
            ' It is "1" (u1) for suspended slabs and empty for ground slabs and single foundations.
            UIndex = "1"
            ' Static design load = VEd × BetaFactor, e.g. 500 kN × 1.15 = 575 kN. It is reused for
            ' every comparison in this method.
            Dim locCurrentLoad = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaFactor
            If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate) Or (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation) Then
                UIndex = String.Empty
            End If
            ' The heading says "static" only when a seismic block will follow, so the two passes
            ' are distinguishable in the report.
            If Pos.Loads.StaticLoad.IsLoadDin4149 Then
                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeterStatic) & V(" u", UIndex))
            Else
                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", UIndex))
            End If
            ' When the inner perimeter was computed with a different perimeter type than the
            ' overall result, a line states the type it was calculated as.
            If results.PerimeterType <> results.InnerPerimeter.PerimeterType Then
                .OutTextRowf(g, GetFormatCalculatedAsPerimeterTypeString(results.InnerPerimeter.PerimeterType))
            End If
            ' With a steel shear head, u0/d is checked against the limit 12; without one, the
            ' ratio is listed only for the slab types in the Select below.
            If results.WithSteelShearHead Then
                PrintU0d(g, results.InnerPerimeter, results.d_crit)
            Else
                Select Case Pos.Geometry.Slab.SlabType
                    ' Without a steel shear head, u0/d is listed only for cast-in-situ and prefabricated slabs;
                    ' slab-on-ground types print nothing here.
                    Case EnumDictionary.SlabTyp.CastInSituSlab, EnumDictionary.SlabTyp.PrefabricatedSlab
                        ' The value is u0 divided by d_crit, e.g. u0 = 1.20 with d = 0.25 gives
                        ' 4.8; both must be in the same length unit for the ratio to be
                        ' dimensionless.
                        PrintLine(g, My.Resources.InputRessource.AppliedColumnPerimeter, New ASFrame.Formula.Operation With {
                                  .Operand1 = New ASFrame.Formula.VarnameOperand With {.Name = "u", .Index = "0"},
                                  .[Operator] = "/",
                                  .Operand2 = New ASFrame.Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.dm").Name, .Index = locVarNameService.Items("Slab.dm").Index}},
                                F((results.InnerPerimeter.u0 / results.d_crit), locAppMeasureUnit.MainLinearUnit, False), True)
                End Select
            End If
            ' Same 0.1 threshold as the seismic check. Below it only u1 is printed, plus the steel
            ' head distance for a cast-in-situ slab.
            If results.InnerPerimeter.ls_ACrit > 0.1 Then
                Dim iterativeText As String = String.Empty
                ' The distance note is added only for a ground slab; a steel shear head suppresses
                ' the "1.0 d" note even when the option is not iterative.
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
                    If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                        iterativeText = $" ({My.Resources.InputRessource.Iterative})"
                    ElseIf results.WithSteelShearHead Then
                        iterativeText = String.Empty
                    Else
                        iterativeText = $" ({1:0.0} d)"
                    End If
                End If
                PrintLine(g, $"{My.Resources.InputRessource.DistanceToTheControlPerimeter} a</bot/crit/>", String.Empty, $"{V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)}{iterativeText}", True)
                ' When the overall perimeter type differs from the one used for A_crit, the area
                ' is tagged with the internal-column text.
                If results.PerimeterType <> results.InnerPerimeter.PerimeterType_Acrit Then
                    PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>", String.Empty, $"{V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##")} ({My.Resources.InputRessource.InternalColumn})", True)
                Else
                    PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>", String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
                End If
                PrintLine(g, String.Format(V("u", UIndex) & " ({0})", V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)), String.Empty, V(results.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
            Else
                ' For a steel shear head in a cast-in-situ slab without a critical distance, the distance from
                ' the head to the inner perimeter is printed before u.
                If results.WithSteelShearHead And Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Then _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</TAB/{1}/>=</TAB/{2}/>{5}", 99, tabVarname, ar, My.Resources.InputRessource.DistanceSteelHeadInnerPerimeter, V("a", "crit"), V(results.a_crit_Distance_Column_u1, locAppMeasureUnit.MainLinearUnit, True)))
                ' Without a critical distance only the basic perimeter u1 is printed, labeled with
                ' UIndex ("1" or empty).
                PrintLine(g, V("u", UIndex), String.Empty, V(results.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
            End If
            ' The formula text is min{1 + √(200/d[mm]); 2}; the value comes from results.Kappa.
            ' For d = 250 mm: 1 + √0.8 ≈ 1.89, printed "1.89"; for d ≤ 200 mm the cap gives
            ' "2.00".
            PrintLine(g, "k", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", results.Kappa.ToString("0.00"), True)

            ' With a steel shear head, ",u1" is inserted into the v_Rd,c indices below, e.g.
            ' "Rd,c,u1,1" instead of "Rd,c,1".
            Dim locusec As String = IIf(results.WithSteelShearHead, ",u1", "")
            ' The prefactor row uses a different resource text for ETAD than for other codes; the
            ' value is CRdc formatted "0.00#", e.g. 0.18 → "0.18", 0.1234 → "0.123".
            If Pos.Common.DesignCode = "ETAD" Then
                If results.WithSteelShearHead And (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab) Then
                    ' Cast-in-situ and prefabricated slabs with a steel shear head print the row
                    ' through direct tab markup at column 99 rather than PrintLine.
                    _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/></TAB/{1}/>=</TAB/{2}/>{6}", 99, tabVarname, ar, String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", $"Rd,c{locusec},1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#")))
                ElseIf results.WithSteelShearHead And Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
                    ' A ground slab with a steel shear head keeps the plain "Rd,c,1" index without
                    ' the ",u1" insert.
                    PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
                Else
                    PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", $"Rd,c{locusec},1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
                End If
            Else
                ' Non-ETAD codes use the generic prefactor resource text with the same index
                ' scheme.
                PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", $"Rd,c{locusec},1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
            End If

            ' The slab type decides both the formula text and which resistance is compared: ground
            ' types compare resistance plus soil relief (VRdcAddDeltaVEd), while others compare
            ' VRdc alone.
            Select Case Pos.Geometry.Slab.SlabType

                Case EnumDictionary.SlabTyp.BottomPlate
                    ' Ground types show the extra 2d/a_crit factor in the v_Rd,c,1 formula text;
                    ' Case Else omits it.
                    PrintLine(g, V("v", $"Rd,c{locusec},1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>{Dot}2d/a</bot/crit/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    ' vmin_Factor is printed with four decimals, e.g. 0.0525 → "0.0525", inside
                    ' the v_min formula text.
                    Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}{Dot}2d/a</bot/crit/>"
                    PrintLine(g, V("v", $"Rd,c{locusec},2"), locu_mindruck, V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    ' The comparison pairs the resistance including the soil term with the design
                    ' load from above.
                    locComparer = GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, locCurrentLoad)
                    locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{S("b")}")
                    'Numerator
                    If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                        ' Iterative soil pressure shows the full A_crit·σ0 relief term; the
                        ' non-iterative text below scales it by 0.5.
                        locNominator = $"{V("V", $"Rd,c{locusec}")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    Else
                        locNominator = $"{V("V", $"Rd,c{locusec}")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    End If
                    PrintLine(g, locNominator, locComparer, locDenominator)

                Case EnumDictionary.SlabTyp.SingleFoundation
                    PrintLine(g, V("v", $"Rd,c{locusec},1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>{Dot}2d/a</bot/crit/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}{Dot}2d/a</bot/crit/>"
                    PrintLine(g, V("v", $"Rd,c{locusec},2"), locu_mindruck, V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    locComparer = GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, locCurrentLoad)
                    ' With automatic σ0, the text divides the concrete resistance by (1 −
                    ' A_crit/A) instead of adding a soil term, matching the seismic
                    ' single-foundation case.
                    If Pos.Loads.StaticLoad.IsSigma0Auto Then
                        locNominator = $"{V("V", $"Rd,c{locusec}")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d / (1 − A</BOT/crit/>/A) = {V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    Else
                        locNominator = $"{V("V", $"Rd,c{locusec}")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    End If
                    locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{S("b")}")
                    PrintLine(g, locNominator, locComparer, locDenominator)

                ' Suspended slab types: no soil relief and no 2d/a_crit factor, and the check is
                ' VRdc against the design load.
                Case Else
                    PrintLine(g, V("v", $"Rd,c{locusec},1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}"
                    PrintLine(g, V("v", $"Rd,c{locusec},2"), locu_mindruck, V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                    locComparer = GetCompareChar(results.InnerPerimeter.VRdc, locCurrentLoad)
                    locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{S("b")}")
                    ' The printed value here is VRdc, which is also the value compared on the line
                    ' above.
                    PrintLine(g, $"{V("V", $"Rd,c{locusec}")} = </ITA/max/> {{{V("v", $"Rd,c{locusec},1")}; {V("v", $"Rd,c{locusec},2")}}} {Dot}{V("u", UIndex)}{Dot}d = {V(results.InnerPerimeter.VRdc, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)

            End Select

            ' When shear reinforcement is required, the upper limit VRd,max is printed and
            ' compared against the design load.
            If results.IsReinforcementRequired Then
                Dim isReact As Double
                If results.WithSteelShearHead Then
                    ' The factor row is labeled k_pu,fo for ground slabs and single foundations
                    ' and k_pu,sl otherwise, but the printed value is kpu_sl in both cases.
                    _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</TAB/{1}/>=</TAB/{2}/>{5}", 99, tabVarname, ar, My.Resources.InputRessource.IncreasingFactorForPunchingShearResistanceFor0, CStr(IIf(Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation, V("k", "pu,fo"), V("k", "pu,sl"))), results.kpu_sl.ToString("0.00#")))
                End If

                ' As in the seismic check, ground slabs and single foundations overwrite this with a
                ' comparison against locCurrentLoad; only Case Else keeps VEdBetaFactor.
                locComparer = GetCompareChar(results.VRdMaxHDB, results.VEdBetaFactor)
                ' This is a printed multiplier only: 1.96 for suspended slabs and 1.5 for
                ' ground slabs and single foundations. Unlike the seismic path, no 1.4 cap applies here.
                isReact = 1.96
                ' Ground slabs and single foundations use 1.5; the 1.96 default remains for all
                ' other slab types.
                If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate OrElse Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation) Then
                    isReact = 1.5
                End If
                Select Case Pos.Geometry.Slab.SlabType
                    Case EnumDictionary.SlabTyp.BottomPlate
                        ' The resource text has one reference string replaced by another before
                        ' formatting, so the static row cites a different document than the
                        ' seismic row, which uses the text unchanged.
                        If Pos.Common.DesignCode = "ETAD" Then PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1.Replace("ETA 12/0454", "TR 060"), "V</bot/Rd,max/>", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
                        locComparer = GetCompareChar(results.VRdMaxHDB, locCurrentLoad)
                        If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                            ' With a steel shear head, the k_pu,fo symbol replaces the numeric
                            ' isReact multiplier in the text.
                            If results.WithSteelShearHead Then
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {V("k", "pu,fo")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            Else
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            End If
                        Else
                            If results.WithSteelShearHead Then
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {V("k", "pu,fo")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            Else
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            End If
                        End If
                    Case EnumDictionary.SlabTyp.SingleFoundation
                        If Pos.Common.DesignCode = "ETAD" And results.ShearSlenderness > 2 Then PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1.Replace("ETA 12/0454", "TR 060"), "V</bot/Rd,max/>", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
                        locComparer = GetCompareChar(results.VRdMaxHDB, locCurrentLoad)
                        ' A single foundation with automatic σ0 shows the (1 − A_crit/A) divisor;
                        ' otherwise the additive A_crit·σ0 term.
                        If Pos.Loads.StaticLoad.IsSigma0Auto Then
                            If results.WithSteelShearHead Then
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {V("k", "pu,fo")}{Dot}({V("V", "Rd,c")}/ (1 − A</BOT/crit/>/A)) = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            Else
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}({V("V", "Rd,c")}/ (1 − A</BOT/crit/>/A)) = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            End If
                        Else
                            If results.WithSteelShearHead Then
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {V("k", "pu,fo")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            Else
                                locNominator = String.Format($"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format$(isReact, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            End If
                        End If
                    Case Else
                        ' The same rescaling as in the seismic check: under ETAD, a prefactor
                        ' difference above 0.0001 shows VRdc / CRdc × CRdc_VRdMax as the
                        ' intermediate value.
                        If (Pos.Common.DesignCode = "ETAD") AndAlso (Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001) Then
                            locNominator = String.Format($"V</bot/Rd,max/> = {Format$(isReact, "0.0#")}{Dot}{V("V", "Rd,c,ETA")} = {Format$(isReact, "0.0#")}{Dot}{V(results.InnerPerimeter.VRdc / results.InnerPerimeter.CRdc * results.InnerPerimeter.CRdc_VRdMax, locAppMeasureUnit.PointloadUnit, True)} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                        Else
                            If results.WithSteelShearHead Then
                                ' Case Else never sees a ground slab or single foundation, so this
                                ' IIf always resolves to the k_pu,sl symbol.
                                locNominator = String.Format($"V</bot/Rd,max/> = {IIf(Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation, V("k", "pu,fo"), V("k", "pu,sl"))}{Dot}{V("V", "Rd,c,u1")} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            Else
                                locNominator = String.Format($"V</bot/Rd,max/> = {Format$(isReact, "0.0#")}{Dot}{V("V", "Rd,c")} = {V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True)}")
                            End If
                        End If
                End Select
                locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{S("b")}")
                ' The ETA-only note compares VRdmax_u0 with β times the static VEd; it is not
                ' printed under ETAD.
                If ((Pos.Common.DesignCode = "ETA") AndAlso (results.VRdmax_u0 < results.BetaFactor * Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit))) And (results.VRdCt >= results.VEdBetaFactor) Then
                    .OutTextRow(False)
                    .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.ThePunchingShearResistanceWithoutShearRein, results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)), locAppMeasureUnit.PointloadUnit.Symbol))
                    .OutTextRow(False)
                End If
                PrintLine(g, locNominator, locComparer, locDenominator)
            End If

            ' Success without reinforcement: no error and no reinforcement required. A non-zero
            ' ErrorID always falls to the next branch.
            If Not results.IsReinforcementRequired And results.ErrorID = 0 Then
                If Pos.Common.DesignCode = "ETA" Then
                    .OutTextRow(False)
                    .OutTextMultiRowf(g, My.Resources.InputRessource.MaximumAllowedPunchingShearWebCrushingLimi)
                    ' Under "ETA" the crushing limit at u0 is printed with its formula text from
                    ' the results and the value followed by the unit symbol.
                    PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString($"{locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)} {locAppMeasureUnit.PointloadUnit.Symbol}"), True)
                End If
                .OutTextRow(False)
                .LineRow(g)
                ' With a steel shear head under ETAD, the chosen head replaces the "no shear
                ' reinforcement" text. Bent-up bars and failure reinforcement apply only to cast-in-situ
                ' and prefabricated slabs.
                If results.WithSteelShearHead And Pos.Common.DesignCode = "ETAD" Then
                    .OutTextRow(g, $"{My.Resources.InputRessource.TypeChosen}:", False)
                    ' Indented to TabStop − 10, the chosen steel shear head is named after the
                    ' "type chosen" label.
                    .OutTextRowf(g, $"</tab/{TabStop - 10}/>{My.Resources.InputRessource.DalnonoDuraSteelShearHead} {results.SteelShearHead.Name}")
                    ' The required bent-up bar area is printed with one decimal in cm² together
                    ' with the bar angle α in degrees, only for cast-in-situ and prefabricated
                    ' slabs.
                    If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then .OutTextRowf(g, $"</tab/{TabStop - 10}/>{My.Resources.InputRessource.BentUpBars} {V("A", "sw,bu-bars,req")} {results.Asw_bu_bars_req:0.0} cm², α={results.Alpha_BentUpBars}°")
                    .LineRow(g)
                    PrintVRdHDS(g, results)
                    If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then PrintFailureReinforcement(g)
                    If Pos.Common.DesignCode = "ETAD" And results.WithSteelShearHead Then
                        PrintSupportingSteelShearHead(g, results)
                    End If
                Else
                    .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                    .LineRow(g)
                End If
                ' When the reinforcement ratio exceeds its maximum, an extra note row is added
                ' below the result box.
                If results.Rho > results.MaxRho Then
                    .OutTextRow(g, My.Resources.InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
                End If
                ' Prefabricated slabs get an additional bond-verification note in the success
                ' case.
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then
                    .OutTextRow(g, My.Resources.InputRessource.BondVerification)
                End If
                ' Returns False when no seismic results exist, so the caller takes its Else branch
                ' and may print the failure reinforcement under ETAD; with seismic results it
                ' returns True and the seismic block follows.
                Return GetSeismicResults() IsNot Nothing
            ElseIf (locCurrentLoad > results.VRdMaxHDB) Or (results.ErrorID <> 0) Then
                .OutTextRow(False)
                ' With seismic results present, the caller prints the failure box after the
                ' seismic rows, so it is skipped here to avoid printing it twice.
                If GetSeismicResults() Is Nothing Then
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    PrintErrors(g, results)
                End If
                retVal = False
            Else
                ' Reinforcement is required and the load stays within VRdMaxHDB: the dynamic
                ' u_crit check is appended when dynamics were calculated, and the pass counts as
                ' OK.
                If results.IsDynamicsCalculated Then
                    .OutTextRow(False)
                    PrintDynLoadUCrit(g, results)
                End If
                retVal = True
            End If
        End With
        Return retVal
    End Function

    ''' <summary>
    ''' Prints the static outer-perimeter check, then, under IsLoadDin4149, the seismic version
    ''' built from the seismic result's outer perimeter.
    ''' </summary>
    Protected Overrides Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult)
        printOuterPerimeterCalculationStatic(g, results)

        If Pos.Loads.StaticLoad.IsLoadDin4149 Then
            Dim locETAResult = GetSeismicResults()
            Dim locComparer As Char = " "
            Dim locNominator As String = String.Empty
            Dim locDenominator As String = String.Empty
            ' Seismic outer load = seismic punching force × the seismic β_red, e.g. 400 kN × 1.05
            ' = 420 kN.
            Dim locCurrentLoad = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * locETAResult.BetaRed
            With PageFrame
                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeterSeismic) & V(" u", "out"))
                ' The seismic outer rows are printed only when that result requires an outer
                ' perimeter; otherwise only the heading appears.
                If locETAResult.IsUaRequired Then
                    PrintUReq(g, locETAResult.OuterPerimeter)
                    .OutTextRow(False)
                    ' The steel-head distance r_out is taken from the static results argument, not
                    ' from the seismic result.
                    If results.WithSteelShearHead Then PrintLine(g, My.Resources.InputRessource.DistanceSteelHeadOuterPerimeter, V("r", "out"), V(results.r_out_prov, locAppMeasureUnit.MainLinearUnit, True), True)
                    PrintLsReq(g, locETAResult.OuterPerimeter)
                    PrintBetaRed(g, locETAResult)
                    ' Markup for β_red reused in the formula text and the load side below.
                    Dim locBetaRed = "</sym/b/></bot/red/>"
                    Select Case Pos.Geometry.Slab.SlabType
                        Case EnumDictionary.SlabTyp.BottomPlate
                            locComparer = GetCompareChar(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locCurrentLoad)
                            locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{locBetaRed}")
                            ' When UseBottomPlateWithBETA_red is set, both the ΔV_Ed symbol and
                            ' the soil term carry β_red in the text; otherwise neither does.
                            If locETAResult.OuterPerimeter.UseBottomPlateWithBETA_red Then
                                PrintLine(g, $"{V("V", "Rd,c,out")}+ {locBetaRed}{Dot}</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)}{Dot}{locBetaRed} = {V(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)
                            Else
                                PrintLine(g, $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)
                            End If

                        Case EnumDictionary.SlabTyp.SingleFoundation
                            locComparer = GetCompareChar(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locCurrentLoad)
                            locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{locBetaRed}")
                            ' With automatic σ0 the soil term is replaced by a division by (1 −
                            ' A_lsw/A), as in the inner-perimeter text.
                            If Pos.Loads.StaticLoad.IsSigma0Auto Then
                                locNominator = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d / (1 − A</BOT/lsw/>/A) = {V(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                            Else
                                locNominator = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                            End If
                            PrintLine(g, locNominator, locComparer, locDenominator)

                        Case Else
                            ' The comparison uses VRdc_a, while the printed value at the end of
                            ' the formula is VRdc_aAddDeltaVEd.
                            locComparer = GetCompareChar(locETAResult.OuterPerimeter.VRdc_a, locCurrentLoad)
                            locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{locBetaRed}")
                            PrintLine(g, $"{V("V", "Rd,c,out")} = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d = {V(locETAResult.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)

                    End Select
                    .OutTextRow(False)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Prints the static outer-perimeter rows and, when dynamics were calculated, the dynamic u_out
    ''' check, except when ErrorID 1020 ends the method early.
    ''' </summary>
    Private Sub printOuterPerimeterCalculationStatic(ByRef g As Graphics, results As ETACalculationResult)
        Dim locComparer As Char = " "
        Dim locNominator As String = String.Empty
        Dim locDenominator As String = String.Empty

        With PageFrame
            ' Static outer load = VEd × the static β_red, e.g. 500 kN × 1.05 = 525 kN.
            Dim locCurrentLoad = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaRed
            .OutTextRow(False)
            If Pos.Loads.StaticLoad.IsLoadDin4149 Then
                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeterStatic) & V(" u", "out"))
            Else
                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeter) & V(" u", "out"))
            End If
            ' ErrorID 1020 prints only the exceeded-tension message, with the fixed value 5.5
            ' formatted into it, and returns before the u_req rows and the dynamic check.
            If results.ErrorID = 1020 Then
                .OutTextRow(False)
                .OutTextRow(g, String.Format(My.Resources.InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 5.5))
                Exit Sub
            End If
            ' Without a required outer perimeter only the "no proof outside required" text is
            ' printed.
            If results.IsUaRequired Then
                PrintUReq(g, results.OuterPerimeter)
                ' The u_req row is written without ending the line; a matching perimeter type
                ' closes it with an empty row, while a different type appends ": calculated as …"
                ' at the current position on the same row.
                If (results.PerimeterType = results.OuterPerimeter.PerimeterType) Then
                    .OutTextRow(False)
                Else
                    .OutTextRowf(g, .Current.X, .Row, String.Concat(": ", GetFormatCalculatedAsPerimeterTypeString(results.OuterPerimeter.PerimeterType)))
                End If

                ' With a steel shear head, the provided distance r_out is printed through direct
                ' tab markup at column 98.
                If results.WithSteelShearHead Then _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/></TAB/{1}/>=</TAB/{2}/>{6}", 98, tabVarname, ar, My.Resources.InputRessource.DistanceSteelHeadOuterPerimeter, "r", "out", V(results.r_out_prov, locAppMeasureUnit.MainLinearUnit, True)))
                PrintLsReq(g, results.OuterPerimeter)
                ' The area inside the shear-reinforced zone is printed only when it exceeds 0.001,
                ' and is tagged as internal column when the perimeter types differ.
                If results.OuterPerimeter.Acrit_lsw > 0.001 Then
                    If results.PerimeterType <> results.OuterPerimeter.PerimeterType_Acrit Then
                        PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheShearReinforcedZone} A</bot/lsw/>", String.Empty, $"{V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##")} ({My.Resources.InputRessource.InternalColumn})", True)
                    Else
                        PrintLine(g, $"{My.Resources.InputRessource.AreaInsideTheShearReinforcedZone} A</bot/lsw/>", String.Empty, V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
                    End If
                End If
                PrintBetaRed(g, results)
                Dim locBetaRed = "</sym/b/></bot/red/>"
                ' Under ETAD the prefactor row is the same with or without a steel shear head;
                ' other codes use the generic prefactor resource.
                If String.Equals(Pos.Common.DesignCode, "ETAD") Then
                    If results.WithSteelShearHead Then
                        PrintLine(g, String.Concat(String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,out,1")), " ", V("C", "Rd,c,out")), String.Empty, String.Empty, results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
                    Else
                        PrintLine(g, String.Concat(String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,out,1")), " ", V("C", "Rd,c,out")), String.Empty, String.Empty, results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
                    End If
                Else
                    PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,out,1")), "C", "Rd,c,out", results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
                End If
                ' Same structure as the inner check: ground types compare resistance plus soil
                ' relief, while other slab types compare VRdc_a alone.
                Select Case Pos.Geometry.Slab.SlabType
                    Case EnumDictionary.SlabTyp.BottomPlate
                        PrintLine(g, V("v", "Rd,c,out 1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        ' v_min's factor is taken from the inner perimeter result, so inner and
                        ' outer v_min text show the same number.
                        Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}"
                        PrintLine(g, V("v", "Rd,c,out 2"), locu_mindruck, V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        locComparer = GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, locCurrentLoad)
                        locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{locBetaRed}")
                        'Numerator
                        If results.OuterPerimeter.UseBottomPlateWithBETA_red Then
                            ' β_red multiplies the soil term only when UseBottomPlateWithBETA_red
                            ' is set; the value shown is VRdc_aAddDeltaVEd in both forms.
                            PrintLine(g, $"{V("V", "Rd,c,out")}+ {locBetaRed}{Dot}</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)}{Dot}{locBetaRed} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)
                        Else
                            PrintLine(g, $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)
                        End If

                    Case EnumDictionary.SlabTyp.SingleFoundation
                        PrintLine(g, V("v", "Rd,c,out 1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}"
                        PrintLine(g, V("v", "Rd,c,out 2"), locu_mindruck, V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        locComparer = GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, locCurrentLoad)
                        locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{locBetaRed}")
                        ' An automatic σ0 prints the (1 − A_lsw/A) divisor form; otherwise the
                        ' additive A_lsw·σ0 term is printed.
                        If Pos.Loads.StaticLoad.IsSigma0Auto Then
                            locNominator = $"{V("V", "Rd,c,out")}+ {locBetaRed}{Dot}</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d / (1 − A</BOT/lsw/>/A) = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                        Else
                            locNominator = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                        End If
                        PrintLine(g, locNominator, locComparer, locDenominator)

                    Case Else
                        PrintLine(g, V("v", "Rd,c,out,1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        Dim locu_mindruck = $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}"
                        PrintLine(g, V("v", "Rd,c,out,2"), locu_mindruck, V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
                        ' Suspended slabs compare VRdc_a with the β_red-scaled load.
                        locComparer = GetCompareChar(results.OuterPerimeter.VRdc_a, locCurrentLoad)
                        locDenominator = String.Format($"{V(locCurrentLoad, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed")}{Dot}{locBetaRed}")
                        PrintLine(g, $"{V("V", "Rd,c,out")} = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", locComparer, locDenominator)

                End Select

            Else
                ' No outer perimeter is needed, so only the explanatory text follows after a blank
                ' row.
                .OutTextRow(False)
                .OutTextRow(g, My.Resources.InputRessource.NoProofOutsideRequired)
            End If
            ' The dynamic outer-perimeter check is printed whenever dynamics were calculated, also
            ' when no outer perimeter is required.
            If results.IsDynamicsCalculated Then
                .OutTextRow(False)
                PrintDynLoadUA(g, results)
            End If
            .OutTextRow(False)

        End With

    End Sub

    ''' <summary>
    ''' Prints u_out,req against u_out,prov on one row. Exact comparisons choose "&lt;", "&gt;" or
    ''' "=", e.g. required 2.40 against available 3.10 gives "&lt;".
    ''' </summary>
    Protected Overrides Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
        Dim locComparer As Char = " "
        Dim nominator As String
        Dim denominator As String
        Dim locItemReq = perimeter.UReq
        If locItemReq < perimeter.UAvailable Then
            locComparer = "<"
        ElseIf locItemReq > perimeter.UAvailable Then
            locComparer = ">"
        Else
            locComparer = "="
        End If
        ' The static labels are chosen by reference identity: only the very object held by
        ' GetStaticResults().OuterPerimeter gets them, and any other perimeter, such as the
        ' seismic one, is labeled with ",E".
        If perimeter Is GetStaticResults.OuterPerimeter Then
            nominator = V("u", "out, req") & " = " & V(perimeter.UReq, locAppMeasureUnit.MainLinearUnit, True)
            denominator = V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True) & " = " & V("u", "out, prov")

        Else
            nominator = V("u", "out, req,E") & " = " & V(perimeter.UReq, locAppMeasureUnit.MainLinearUnit, True)
            denominator = V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True) & " = " & V("u", "out, prov")
        End If
        ' The row is written with the False argument, and printOuterPerimeterCalculationStatic
        ' then either ends it with an empty row or appends the perimeter-type text on it.
        _PageFrame.OutTextRowf(g, $"{nominator} {locComparer} {denominator}", False)
    End Sub

    ''' <summary>
    ''' Checks the loaded-area ratio u0/d against the limit 12 and prints it on one tab-aligned row.
    ''' For u0 = 1.6 and d = 0.2 the ratio is 8, printed "8 &lt; 12". A d of zero makes the Double
    ''' ratio Infinity and the character "&gt;".
    ''' </summary>
    Private Sub PrintU0d(ByRef g As Graphics, ByRef perimeter As IInnerPerimeterResultETA(Of EnumDictionary.PerimeterType), ByRef d As Double)
        Dim locComparer As Char = " "
        Dim nominator As String
        Dim denominator As String
        Const maxU0d As Double = 12.0
        Dim u0_d As Double = perimeter.u0 / d
        If u0_d < maxU0d Then
            locComparer = "<"
        ElseIf u0_d > maxU0d Then
            locComparer = ">"
        Else
            locComparer = "="
        End If
        ' The ratio is formatted with "0.##", so 8 prints as "8" and 7.456 as "7.46".
        nominator = V("u", "0") & "/d = " & (perimeter.u0 / d).ToString("0.##")
        ' The limit side reads "12 = max u0/d", since the constant formatted with "0.##" drops the
        ' decimals.
        denominator = $"{maxU0d.ToString("0.##")} = {V("max u", "0")}/d"
        _PageFrame.OutTextRowf(g, String.Format("{1}</TAB/{0}/>{2} {3} {4}", tabDescription, My.Resources.InputRessource.PerimeterOfLoadedArea, nominator, locComparer, denominator))
    End Sub

    ''' <summary>
    ''' Same pattern as PrintUReq for the shear-reinforced length: exact comparison of required and
    ''' available l_s, with static labels chosen by reference identity against the static outer
    ''' perimeter.
    ''' </summary>
    Protected Overrides Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
        Dim locComparer As Char = " "
        Dim nominator As String
        Dim denominator As String
        Dim locItemReq = perimeter.LsReq
        If locItemReq < perimeter.LsAvailable Then
            locComparer = "<"
        ElseIf locItemReq > perimeter.LsAvailable Then
            locComparer = ">"
        Else
            locComparer = "="
        End If
        If perimeter Is GetStaticResults.OuterPerimeter Then
            nominator = V("l", "s, req") & " = " & V(perimeter.LsReq, locAppMeasureUnit.MainLinearUnit, True)
            denominator = V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True) & " = " & V("l", "s, prov")

        Else
            nominator = V("l", "s, req,E") & " = " & V(perimeter.LsReq, locAppMeasureUnit.MainLinearUnit, True)
            denominator = V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True) & " = " & V("l", "s, prov")
        End If
        ' Unlike PrintUReq, this row is printed through PrintLine, so it is completed immediately.
        PrintLine(g, nominator, locComparer, denominator)
    End Sub

    ''' <summary>
    ''' Prints the base VRd,sy rows and then, under IsLoadDin4149, the seismic steel-resistance
    ''' check per slab type.
    ''' </summary>
    Protected Overrides Sub PrintVRdSy(ByRef g As Graphics, results As IDefaultResult)
        MyBase.PrintVRdSy(g, results)

        If Pos.Loads.StaticLoad.IsLoadDin4149 Then
            Dim locETAResult = GetSeismicResults()
            ' Seismic load for this check = seismic punching force × the seismic BetaFactor.
            Dim locPEPST = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * locETAResult.BetaFactor
            Dim locComparer As Char = " "
            Select Case Pos.Geometry.Slab.SlabType
                Case EnumDictionary.SlabTyp.BottomPlate
                    ' Both sides are rounded to one decimal before comparing, so 250.04 and 250.01
                    ' both become 250.0 and are compared as equal.
                    locComparer = GetCompareChar(Math.Round(locETAResult.VRdSyAddDeltaVEd, 1), Math.Round(locPEPST, 1))
                    Dim locNominator As String = $"{V("V", "Rd,sy,E")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed,E/> = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")} + {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.VRdSyAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    ' Iterative soil pressure shows the full A_crit·σ0 term; otherwise the text
                    ' carries the 0.5 factor.
                    If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
                        locNominator = $"{V("V", "Rd,sy,E")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed,E/> = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")} + {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.VRdSyAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    Else
                        locNominator = $"{V("V", "Rd,sy,E")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed,E/> = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")} + {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.VRdSyAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    End If

                    Dim locDenominator As String = $"{V(locPEPST, locAppMeasureUnit.PointloadUnit, True)} = V</bot/Ed,E/>{Dot}{S("b")}"
                    PrintLine(g, locNominator, locComparer, locDenominator)
                Case EnumDictionary.SlabTyp.SingleFoundation
                    locComparer = GetCompareChar(Math.Round(locETAResult.VRdSyAddDeltaVEd, 1), Math.Round(locPEPST, 1))
                    ' With a steel shear head, "·0.5" is inserted after β in the soil term of the
                    ' non-automatic text. The CType requires results to be an ETACalculationResult
                    ' and throws InvalidCastException otherwise.
                    Dim locusec As String = IIf(CType(results, ETACalculationResult).WithSteelShearHead, $"{Dot}0.5", "")
                    Dim locNominator As String
                    ' Automatic σ0 again replaces the soil term with the (1 − A_crit/A) divisor.
                    If Pos.Loads.StaticLoad.IsSigma0Auto Then
                        locNominator = $"{V("V", "Rd,sy,E")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed,E/> = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")} / (1 − A</BOT/crit/>/A) = {V(locETAResult.VRdSyAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    Else
                        locNominator = $"{V("V", "Rd,sy,E")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed,E/> = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")} + {S("b")}{locusec}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(locETAResult.VRdSyAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}"
                    End If
                    Dim locDenominator As String = $"{V(locPEPST, locAppMeasureUnit.PointloadUnit, True)} = V</bot/Ed,E/>{Dot}{S("b")}"
                    PrintLine(g, locNominator, locComparer, locDenominator)
                Case Else
                    ' Suspended slabs compare VRdSy with VEd_BetaFak_VRdsy, both rounded to one
                    ' decimal.
                    locComparer = GetCompareChar(Math.Round(locETAResult.VRdSy, 1), Math.Round(locETAResult.VEd_BetaFak_VRdsy, 1))
                    Dim nominator As String = $"{V("V", "Rd,sy,E")} = {V("m", "C")}{Dot}{V("n", "C")}{Dot}d</bot/A/>² / 4{Dot}</SYM/p/>{Dot}{V("f", "yd")}/{S("h")} = {V(locETAResult.VRdSy, locAppMeasureUnit.PointloadUnit, True)}"
                    ' The load side ends with the Nue value in parentheses, formatted "0.00", e.g.
                    ' 1.2 → "1.20".
                    Dim denominator As String = $"{V(locETAResult.VEd_BetaFak_VRdsy, locAppMeasureUnit.PointloadUnit, True)} = V</bot/Ed,E/>{Dot}{S("b")}{$" ({S("h")} = {Format$(locETAResult.Nue, "0.00")})"}"
                    PrintLine(g, nominator, locComparer, denominator)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Prints nothing and always returns False for this reinforcement-ratio check.
    ''' </summary>
    Protected Overrides Function PrintRoh_LT_MinRoh_NA9_3_1_1(g As Graphics, results As IReinforcementRatioResult) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The steel shear head input rows are printed directly after the base concrete-cover rows.
    ''' </summary>
    Protected Overrides Sub PrintConcretCover(ByRef g As Graphics)
        MyBase.PrintConcretCover(g)
        PrintDuraSteelShearheadInput(g)
    End Sub

    Private Sub PrintDuraSteelShearheadInput(g As Graphics)
        ' The steel shear head rows need static results of type ETACalculationResult; TypeOf on
        ' Nothing is False, so without results nothing is printed.
        If Not Pos.Results Is Nothing AndAlso TypeOf GetStaticResults() Is ETACalculationResult Then
            Dim locResults = GetStaticResults()
            If locResults.WithSteelShearHead Then
                ' The head dimensions are read in the main linear unit and formatted with its
                ' format; c_DURA is formatted with the same format as stored.
                Dim locA = locResults.SteelShearHead.A.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                Dim locB = locResults.SteelShearHead.B.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                Dim locH = locResults.SteelShearHead.h.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                Dim c_steel = locResults.c_DURA.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                ' The cover variable is the ".co" entry for ground slabs and single foundations and the ".cu"
                ' entry for all other slab types.
                Dim indexCover As String = IIf(Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate, "DURASteelShearHead.co", "DURASteelShearHead.cu").ToString
                Dim locUnit = locAppMeasureUnit.MainLinearUnit.Symbol

                ' One tab-aligned row lists the three head dimensions as "a / b / h = A unit / B
                ' unit / H unit", with names and indices from the variable-name service and the
                ' label at tab column 69.
                _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/> / {11}</BOT/{12}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {7} / {13} {7}",
                                                        69, tabVarname, ar, My.Resources.InputRessource.DuraSteelShearHeadMeasures,
                                                        locVarNameService.Items("DURASteelShearHead.a").Name, locVarNameService.Items("DURASteelShearHead.a").Index, locA, locUnit,
                                                        locVarNameService.Items("DURASteelShearHead.b").Name, locVarNameService.Items("DURASteelShearHead.b").Index, locB,
                                                        locVarNameService.Items("DURASteelShearHead.h").Name, locVarNameService.Items("DURASteelShearHead.h").Index, locH))
                ' The cover row uses the ".co" or ".cu" entry chosen above for both the name and
                ' the index.
                PrintLine(g, My.Resources.InputRessource.DuraSteelShearHeadConcreteCover, locVarNameService.Items(indexCover).Name, locVarNameService.Items(indexCover).Index, c_steel, locUnit)
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then
                    ' The bent-up bar angle is printed in whole degrees, and only for cast-in-situ and
                    ' prefabricated slabs.
                    Dim startd = locResults.Alpha_BentUpBars.ToString("0")
                    ' The angle row passes Nothing as its index and prints the value with a degree
                    ' sign and no separate unit.
                    PrintLine(g, My.Resources.InputRessource.DuraBentUpBars, "α", Nothing, $"{startd}°", String.Empty)
                End If
            End If
        End If
    End Sub

End Class
