' Prints the short-form punching-shear section for the HDB + DIN 1045-1 case by overriding the
' default short printout's load block and calculation block. PrintLoads writes the input loads and
' their increase factors. PrintCalculation then walks an HDBDIN10451CalculationResult in a fixed
' order: reinforcement-ratio checks, control perimeter, an early verdict, then the outer perimeter
' and the chosen type. Each failed check prints a verdict between separator lines and returns, so
' later rows appear only when every earlier gate has passed. PrintBetaRed and PrintComment10529
' are helpers called from that sequence, and all rows go through the page frame and the inherited
' PrintLine.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.Measurement.Linear
Imports SOLRITO.Results
Imports ASFrame.Extensions
Imports ASFrame.Printing.Table
Imports SOLRITO.Contracts
Imports SOLRITO.Printing.My.Resources

''' <summary>
''' Registered through HdbSpecificPrinting under the label "HDB + DIN 1045-1" in the HDB category.
''' Only PrintLoads and PrintCalculation replace base behaviour; the two other methods are new
''' helpers.
''' </summary>
<HdbSpecificPrinting(0, "All", "HDB + DIN 1045-1",
                     False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingHDBDIN10451
    Inherits SpecificShortPrintingDefault

    ''' <summary>
    ''' Prints load rows in a fixed order: static load, dynamic min/max, the two increase factors,
    ''' and the soil pressure when it applies.
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)
        'Point load, live load
        Dim myPageFrame = _PageFrame
        ' The load is read in the user's point-load unit and formatted with that unit's format, so
        ' the value and the symbol on the next line always match.
        Dim s = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        Dim unit = locAppMeasureUnit.PointloadUnit.Symbol
        PrintLine(g, InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, s, unit)

        ' Min and max share one row as "min/max", both in the point-load unit.
        s = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & "/" &
            Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        ' The dynamic row reuses the StaticLoad.VEd name with ",dyn" appended to its index, and it
        ' keeps the point-load unit from the static row.
        PrintLine(g, (InputRessource.DynLoad & " (Min/Max)"), locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index & ",dyn", s, unit)

        ' The percentage is shown as a multiplier: 15 percent gives "1.15", and 0 gives "1.00".
        s = (1.0 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100.0).ToString("0.00")
        ' The empty unit is kept for both factor rows, because the factors have no dimension.
        unit = String.Empty
        PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, s, unit)

        s = (1.0 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100.0).ToString("0.00")
        PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, s, unit)

        ' Soil pressure is printed only for single foundations with a positive Sigma0.
        If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation AndAlso Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
            s = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
            unit = locAppMeasureUnit.DistributedloadUnit.Symbol
            ' Printed with fixed symbol markup and index "0" rather than a name-service entry.
            PrintLine(g, InputRessource.SoilPressure, "</sym/s/>", "0", s, unit)
        End If
    End Sub

    ''' <summary>
    ''' Adds the reduced load-increase row ("red" index). Its value and suffix depend on the unit
    ''' case and the HDB DIN 1045-1 perimeter options.
    ''' </summary>
    Protected Sub PrintBetaRed(ByRef g As Graphics, options As ICalcOption, results As Calculation.IDefaultResult)
        Dim unit = String.Empty
        ' Unit cases 1 and 5 print BetaFactor instead of BetaRed with no suffix, and they return
        ' before any option is looked at.
        If Pos.Common.UnitCase = 1 Or Pos.Common.UnitCase = 5 Then
            PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaFactor.ToString("0.00"), unit)
            Exit Sub
        End If
        If results Is Nothing OrElse options Is Nothing Then Exit Sub
        ' Options of any other type print nothing.
        If TypeOf options Is HDBDIN1045_1CalcOption Then
            Dim opt = CType(options, HDBDIN1045_1CalcOption)
            ' The inner option picks the suffix. Heft 600 passes the choice on to the outer
            ' option, and inner values not listed here print no row.
            Select Case opt.InnerOptions
                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.DAfStbHeft_600
                    ' Outer options other than these three print no row.
                    Select Case opt.OuterOptions
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.DAfStbHeft600_mit_Einschnürung
                            PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaRed.ToString("0.00") & " " & InputRessource.HDBApproval, unit)
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.Heft_525
                            PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaRed.ToString("0.00") & " (Heft 525)", unit)
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.NichtBewehrt
                            PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaRed.ToString("0.00"), unit)
                    End Select
                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.DAfStbHeft_240
                    PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaRed.ToString("0.00") & " " & InputRessource.HDBApproval, unit)
                    Exit Sub
                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.Heft_691
                    PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, "red", results.BetaRed.ToString("0.00") & " (Heft 691)", unit)
                    Exit Sub
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns at once unless the position holds an HDBDIN10451CalculationResult. Each gate below
    ''' ends with a verdict and Exit Sub, so the outer-perimeter rows print only after every gate
    ''' has passed.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        If Pos.Results Is Nothing Then Exit Sub

        If TypeOf Pos.Results Is HDBDIN10451CalculationResult Then
            Dim results = CType(Pos.Results, HDBDIN10451CalculationResult)
            Dim s As String
            Dim unit As String
            With _PageFrame
                ' MaxRho is rounded to two decimals and Rho gets a 0.0001 margin. With Rho 2.0, a
                ' MaxRho of 1.996 rounds to 2.00 and passes, but 1.994 rounds to 1.99, which is
                ' below 1.9999, and the output stops here.
                If Math.Round(results.MaxRho, 2) < results.Rho - 0.0001 Then
                    'Vorhandener Bewehrung größer als zulässige Bewehrung
                    .OutTextRow(False)
                    .OutTextRowf(g, String.Format(InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, results.Rho, results.MaxRho))
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                ' The same rounding applies to the lower limit. MinRhoMoments 0.254 rounds to
                ' 0.25, which exceeds Rho 0.2 + 0.0001, so the minimum-moment notes print and the
                ' proof is reported as not realised.
                If Math.Round(results.MinRhoMoments, 2) > results.Rho + 0.0001 Then
                    'Bewehrung ist kleiner als minimale Momentbewehrung
                    PrintComment10529(g, results)
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                'Ergebnisse am kritischen Rundschnitt
                .OutTextRow(False)
                .OutTextRowf(g, B(String.Format("{0} {1}", InputRessource.Results, InputRessource.AtTheControlPerimeter)))
                s = results.InnerPerimeter.UCrit.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                unit = locAppMeasureUnit.MainLinearUnit.Symbol
                ' The perimeter length uses the main linear unit. The two shear rows below are per
                ' length and use the line-load unit.
                PrintLine(g, InputRessource.LengthOfPerimeter, "u", "crit", s, unit)
                s = results.InnerPerimeter.VEdM.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.LineloadUnit))
                unit = locAppMeasureUnit.LineloadUnit.Symbol
                PrintLine(g, InputRessource.DesignActionEffect, locVarNameService.Items("StaticLoad.VEd").Name.ToLower, locVarNameService.Items("StaticLoad.VEd").Index, s, unit)
                s = results.InnerPerimeter.VRdCtM.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.LineloadUnit))
                PrintLine(g, InputRessource.PunchingShearResistanceOfConcrete, "v", "Rd,ct", s, unit)
                s = results.VRdMaxHDB.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                ' VRd,max is a force, so it switches to the point-load unit.
                PrintLine(g, InputRessource.MaximumLoad, "V", "Rd,max", s, locAppMeasureUnit.PointloadUnit.Symbol)

                .OutTextRow(False)
                ' And binds tighter than OrElse, so this reads (no error and no reinforcement
                ' needed) or constructive per DIN 4149. The DIN 4149 flag alone is enough to end
                ' here.
                If results.ErrorID = 0 And Not results.IsReinforcementRequired OrElse
                   results.IsConstructiveDIN4149 Then
                    .LineRow(g)
                    If results.IsConstructiveDIN4149 Then
                        .OutTextRow(g, InputRessource.DIN4149)
                    Else
                        .OutTextRow(g, InputRessource.NoShearReinforcementRequired)
                    End If
                    .LineRow(g)
                    Exit Sub
                End If
                ' A nonzero ErrorID also reaches this branch and prints the same inequality row.
                If results.VEdBetaFactor > results.VRdMaxHDB Or results.ErrorID <> 0 Then
                    .OutTextRow(False)
                    ' Builds "VEd·β = value", the left side of the row comparing the increased
                    ' load with VRd,max,DKA.
                    Dim s1 = VEdFormat & Dot & "</sym/b/> = " & V(results.VEdBetaFactor, locAppMeasureUnit.PointloadUnit)
                    Dim s2 = V(results.VRdMaxHDB, locAppMeasureUnit.PointloadUnit) & " = V</bot/Rd,max,DKA/>"
                    PrintLine(g, s1, ">"c, s2)
                    .LineRow(g)
                    .OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                'Ergebnisse am Außenrundschnitt
                .OutTextRowf(g, B(String.Format("{0} {1}", InputRessource.Results, InputRessource.AtTheOuterPerimeter)))
                ' Required and available rail lengths share one row, both in the main linear unit.
                s = results.OuterPerimeter.LsReq.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " &
                    results.OuterPerimeter.LsAvailable.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                unit = locAppMeasureUnit.MainLinearUnit.Symbol
                PrintLine(g, $"{InputRessource.LengthOfRail} ({InputRessource.Required} / {InputRessource.Available})",
                          "l", "s", s, unit)

                ' GetCalcOption's result goes straight to PrintBetaRed, which prints nothing when
                ' it is Nothing or another type (except for unit cases 1 and 5).
                PrintBetaRed(g, Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)(), results)

                s = results.OuterPerimeter.UReq.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " &
                    results.OuterPerimeter.UAvailable.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, $"{InputRessource.LengthOfPerimeter}({InputRessource.Required} / {InputRessource.Available})",
                          "u", "a", s, unit)

                s = results.OuterPerimeter.VEdM.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.LineloadUnit))
                unit = locAppMeasureUnit.LineloadUnit.Symbol
                PrintLine(g, InputRessource.DesignActionEffect, "v", "Ed,a", s, unit)
                s = results.OuterPerimeter.VRdCtM.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.LineloadUnit))
                PrintLine(g, InputRessource.PunchingShearResistanceOfConcrete, "v", "Rd,ct,a", s, unit)

                .OutTextRow(False)
                ' VRd,sy is formatted and labelled in the point-load unit, although its symbol is
                ' a lowercase v.
                s = results.VRdSy.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                unit = locAppMeasureUnit.PointloadUnit.Symbol
                PrintLine(g, InputRessource.ResistanceWithPunchingShearReinforcement, "v", "Rd,sy", s, unit)

                .OutTextRow(False)
                ' The bond failure notice replaces the chosen type only for prefabricated slabs. For
                ' other slab types the type is printed even if BoundProofIsSuccess is False.
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab And Not results.BoundProofIsSuccess Then
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.BondVerification.TheBondCanNotBeGuaranteed)
                    .LineRow(g)
                Else
                    ' The label is written first; the inner/outer type text is then placed on the
                    ' same PageFrame.Row.
                    .OutTextRowf(g, String.Format("{0}:", InputRessource.TypeChosen), False)
                    Dim tyoeso As String = String.Format("{0} / {1}", results.TypeIn, results.TypeOut)
                    Dim size = g.MeasureString(tyoeso, PageFrame.Font)
                    ' The text starts at the description tab but moves left if it would run past
                    ' the right edge. With left 50, tab 200, right 500 and width 300, Min(250,
                    ' 200) puts it at 200.
                    PageFrame.OutTextRowf(g, CSng(Math.Min(PageFrame.ClientBound.Left + tabDescription, PageFrame.ClientBound.Right - size.Width)), PageFrame.Row, tyoeso)
                End If

            End With
        End If
    End Sub

    ''' <summary>
    ''' Explains a reinforcement ratio below the moment minimum and adds the DIN 1045-1
    ''' edge-reinforcement note when IsDIN10529 is set. Both blocks are independent and may each
    ''' print.
    ''' </summary>
    Protected Sub PrintComment10529(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        With PageFrame
            ' Rho is compared here without the rounding and margin that PrintCalculation uses
            ' before calling this method.
            If results.Rho < results.MinRhoMoments Then
                .OutTextRow(False)
                ' Each direction's ratio times the slab dm in cm gives the area shown in cm²/m;
                ' for example 0.25 with dm 20 prints 5. The literal "\n" sequences in the resource
                ' text are turned into "|" and split, so each part becomes its own row.
                Dim ss = String.Format(InputRessource.MinimumMoments,
                                       results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm(cm), results.MinRhoMomentsY _
                                       , results.MinRhoMomentsY * Pos.Geometry.Slab.dm(cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For c = 0 To ss.Length - 1
                    .OutTextRowf(g, ss(c))
                Next
            End If


            If results.IsDIN10529 Then
                .OutTextRow(False)
                ' The row appends a formatted spacing condition, s_w < 100 mm, to the resource
                ' text.
                .OutTextRowf(g, InputRessource.FollowingDIN10451SpecialEdgeReinforcement & V(" s", " w") & U(" < ") & V(100.0, mm))
                .OutTextRowf(g, InputRessource.NecassaryAlongFreeEdge)
            End If

        End With
    End Sub

End Class
