' Prints the punching-shear report for the EC2SWE design code, building on the EC2 printer by
' overriding its load, column, VRd,sy and calculation steps. PrintLoads and PrintColumn write
' input rows through PrintLine, showing each value in the unit chosen in LocAppMeasureUnit.
' PrintCalculation runs only when Pos.Results is an EC2CalculationResult. It then prints the proof
' in order: the reinforcement-ratio checks, the optional β derivation, the inner control perimeter
' and VRd,max. After that it ends in one of three ways: a no-shear-reinforcement exit, a failure
' exit, or the outer perimeter, anchor table, chosen types and element output. Each Exit Sub
' leaves every later section unprinted.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Results

<HdbSpecificPrinting(0, "All", "EC2SWE", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingEC2SWE
    Inherits SpecificPrintingEC2

#Region "Klasse SpecificPrintingEC2SWE"

#Region "Constructor"

    '''<summary>
    ''' Constructor
    '''</summary>
    Public Sub New()
    End Sub

#End Region

    '''<exclude></exclude>
    '''<summary>
    ''' Abgelöste Last ermitteln
    '''</summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)

        Dim stValue As String
        Dim stUnit As String

        ' The piercing load row is labelled γd·VEd. The name and index come from the
        ' LocVarNameService entry for StaticLoad.VEd, and the value is converted to PointloadUnit
        ' and printed in that unit's format and symbol.
        PrintLine(g, My.Resources.InputRessource.PiercingLoad, "</SYM/g/></BOT/d/>" & Dot & LocVarNameService.Items("StaticLoad.VEd").Name,
                  LocVarNameService.Items("StaticLoad.VEd").Index,
                  Pos.Loads.StaticLoad.VEd(LocAppMeasureUnit.PointloadUnit).ToString(LocAppMeasureUnit.Format(LocAppMeasureUnit.PointloadUnit)),
                  CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit).Symbol)

        ' The stored percentage is printed as a factor with no unit. For example, 15 gives 1 +
        ' 15/100 = 1.15, printed as "1.15", and 0 prints "1.00".
        stValue = (1 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100).ToString("0.00")
        stUnit = String.Empty
        PrintLine(g, My.Resources.InputRessource.LoadIncrease, LocVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, LocVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, stValue, stUnit)

        ' Soil pressure and the punching area are printed only for ground slabs with
        ' a positive Sigma0. A zero or negative value prints neither.
        If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
            If Pos.Loads.StaticLoad.Sigma0(LocAppMeasureUnit.DistributedloadUnit) > 0 Then

                stValue = Pos.Loads.StaticLoad.Sigma0(LocAppMeasureUnit.DistributedloadUnit).ToString(LocAppMeasureUnit.Format((LocAppMeasureUnit.DistributedloadUnit)))
                stUnit = CType(LocAppMeasureUnit.DistributedloadUnit, SellaVia.Measurement.MeasurementUnit).Symbol

                ' This row uses a fixed symbol and index "0" instead of a LocVarNameService entry.
                ' PrintPunchingArea then prints the punching area directly beneath it.
                PrintLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", stValue, stUnit)
                PrintPunchingArea(g)
            End If
        End If

        Dim calcOption As EC2SWECalcOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of EC2SWECalcOption)()

    End Sub

    '''<summary>
    ''' Ausgabe Stütze, Öffnungsfläche, Mindestbewehrung, Bewehrung , Bügelpaket
    '''</summary>
    Protected Overrides Sub PrintColumn(ByRef g As Graphics)

        ' The base column rows are printed first, so the penetration depth appears as the last
        ' column row.
        MyBase.PrintColumn(g)

        ' Penetration depth is converted to MainLinearUnit and printed in that unit's format.
        PrintLine(g, My.Resources.InputRessource.ColumnPenetrationDepth, LocVarNameService.Items("Column.PenetrationDepth").Name,
                  LocVarNameService.Items("Column.PenetrationDepth").Index,
                  Pos.Geometry.Column.PenetrationDepth(LocAppMeasureUnit.MainLinearUnit).ToString(LocAppMeasureUnit.Format(LocAppMeasureUnit.MainLinearUnit)),
                  CType(LocAppMeasureUnit.MainLinearUnit, SellaVia.Measurement.MeasurementUnit).Symbol)

    End Sub

    '''<exclude/>
    Protected Overrides Sub PrintVRdSy(ByRef g As Graphics, results As SOLRITO.Contracts.Calculation.IDefaultResult)
        ' CType here requires results to be an EC2CalculationResult. Any other result type throws
        ' InvalidCastException before anything is printed.
        Dim myResult As EC2CalculationResult = CType(results, EC2CalculationResult)
        Dim stSign As Char = " "c
        ' Both sides are rounded to one decimal before they are compared. For example, VRdSy
        ' 250.04 and VEd·β 249.96 both round to 250.0, so "=" is printed.
        Dim ConBetaFak As Double = Math.Round(results.VRdSy, 1)

        If ConBetaFak < Math.Round(myResult.VEd_BetaFak_VRdsy, 1) Then
            stSign = "<"c
        ElseIf ConBetaFak > Math.Round(myResult.VEd_BetaFak_VRdsy, 1) Then
            stSign = ">"c
        Else
            stSign = "="c
        End If

        ' The row shows VRd,sy = m·n·AA·fyd/η with its value, the sign, the VEd·β value built from
        ' VEdFormat_sy, and η (results.Nue) with two decimals.
        _PageFrame.OutTextRowf(g, "V</bot/Rd,sy/> = m</sym/#215/>n</sym/#215/>A</bot/A/></sym/#215/>f</bot/yd/>/</sym/h/> = " & V(results.VRdSy,
                                         CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)) & " " & stSign & " " &
                                V(myResult.VEd_BetaFak_VRdsy, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)) & " =  </sym/g/> </bot/d/>" & Dot & VEdFormat_sy & "</sym/#215/> </sym/b/> (</sym/h/> = " & Format(results.Nue, "0.00") & ")")
    End Sub

    '''<exclude/>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)

        ' Nothing at all is printed when Results is Nothing or is some other result type.
        If Pos.Results IsNot Nothing Then

            If TypeOf Pos.Results Is EC2CalculationResult Then
                Dim EC As EC2CalculationResult = CType(Pos.Results, EC2CalculationResult)
                With _PageFrame

                    ' MaxRho is rounded to two places, and Rho must exceed it by more than 0.0001
                    ' for the check to fail. For example, MaxRho 1.5 and Rho 1.5004 fail (1.50 <
                    ' 1.5003), and the report then only states that the proof is not realised.
                    If Math.Round(EC.MaxRho, 2) < EC.Rho - 0.0001 Then
                        .OutTextRow(False)
                        .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, EC.Rho, EC.MaxRho))
                        .OutTextRow(False)
                        .LineRow(g)
                        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                        .LineRow(g)
                        ' Not possible
                        Exit Sub
                    End If

                    ' This mirrors the maximum check. MinRhoMoments rounded to two places must
                    ' exceed Rho + 0.0001. For example, 0.504 rounds to 0.50 and beats Rho 0.45,
                    ' so PrintComment10529 runs and the proof stops.
                    If Math.Round(EC.MinRhoMoments, 2) > EC.Rho + 0.0001 Then
                        PrintComment10529(g, EC)
                        .OutTextRow(False)
                        .LineRow(g)
                        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                        .LineRow(g)
                        ' Mindestbewehrung wird unterschritten
                        Exit Sub
                    End If

                    Dim stSign As Char = " "c
                    Dim stFormulaLine1 As String = String.Empty
                    Dim stFormulaLine2 As String = String.Empty

                    'neuer Sicherheitsbeiwert
                    If EC.IsLEFVisible Then

                        ' The β derivation is printed only when the inner perimeter option is
                        ' Default. Otherwise IsLEFVisible adds just a blank row.
                        If EC2CalcOption.InnerPerimeterOptions.Default = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of EC2CalcOption)().InnerOptions Then
                            .OutTextRowf(g, U(My.Resources.InputRessource.DeterminationOfLoadIncreaseFactor) & " " & S("b") & " " & My.Resources.InputRessource.EC2)

                            .OutTextRow(False)

                            ' The derivation lists Mx and M_Y in PointmomentUnit, then kx and ky
                            ' with two to four decimals, then W1x and W1y in AsSurfaceUnit. The β
                            ' formula with BetaFactor comes last.
                            .OutTextRowf(g, $"{V("StaticLoad.Mx")} = {V(Pos.Loads.StaticLoad.Mx(LocAppMeasureUnit.PointmomentUnit), CType(LocAppMeasureUnit.PointmomentUnit, SellaVia.Measurement.MeasurementUnit))}    {V("StaticLoad.My")} = {V(Pos.Loads.StaticLoad.M_Y(LocAppMeasureUnit.PointmomentUnit), CType(LocAppMeasureUnit.PointmomentUnit, SellaVia.Measurement.MeasurementUnit))}")
                            .OutTextRowf(g, "k</bot/x/> = " & EC.LoadIncreaseResults.kx.ToString("0.00##") & " k</bot/y/> = " & EC.LoadIncreaseResults.ky.ToString("0.00##"))
                            .OutTextRowf(g, "W</bot/1,x/> = " & V(EC.LoadIncreaseResults.W1x, CType(LocAppMeasureUnit.AsSurfaceUnit, SellaVia.Measurement.MeasurementUnit)) &
                            "  W</bot/1,y/> = " & V(EC.LoadIncreaseResults.W1y, CType(LocAppMeasureUnit.AsSurfaceUnit, SellaVia.Measurement.MeasurementUnit)))
                            .OutTextRow(False)
                            .OutTextRowf(g, $"")
                            .OutTextRowf(g, "ß = 1 + u</bot/1/></sym/#215/></sqr/2/>(k</bot/x/></sym/#215/>M</bot/Ed/>/(V</bot/Ed,x/></sym/#215/>W</bot/1,x/>))²+(k</bot/y/></sym/#215/>M</bot/Ed/>/(V</bot/Ed,y/></sym/#215/>W</bot/1,y/>))²</sqr/E/> = " & EC.BetaFactor.ToString("0.0##"))
                        End If

                        .OutTextRow(False)
                    End If

                    .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", "crit"))

                    ' A condition text is printed only when the governing perimeter type differs
                    ' from the inner perimeter's type. Pos.Common.UnitCase chooses the text: 2 and
                    ' 6 give the e condition, 3 gives the c condition, 4 and 7 give both. Any
                    ' other case gets no condition text. In every case the type description is
                    ' then appended on the same row at the current X.
                    If EC.PerimeterType <> EC.InnerPerimeter.PerimeterType Then
                        Select Case Pos.Common.UnitCase
                            Case 2, 6
                                .OutTextRowf(g, "e > 3 " & V("Slab.dm"), False)
                            Case 3
                                .OutTextRowf(g, "c > 3 " & V("Slab.dm"), False)
                            Case 4, 7
                                .OutTextRowf(g, "c > 3 " & V("Slab.dm") & "; e > 3 " & V("Slab.dm"), False)
                        End Select
                        .OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(EC.InnerPerimeter.PerimeterType))
                    End If

                    PrintLine(g, "u</bot/0/>", String.Empty, V(EC.InnerPerimeter.U0, CType(LocAppMeasureUnit.MainLinearUnit, SellaVia.Measurement.MeasurementUnit)), True)

                    ' When ls_ACrit is above 0.1, ucrit is printed with that distance in
                    ' parentheses and takes its value from ucrit_ls_ACrit. Otherwise plain UCrit
                    ' is used.
                    If EC.InnerPerimeter.ls_ACrit > 0.1 Then
                        PrintLine(g, $"u</bot/crit/> ({V(EC.InnerPerimeter.ls_ACrit, CType(LocAppMeasureUnit.MainLinearUnit, SellaVia.Measurement.MeasurementUnit))})", String.Empty, V(EC.InnerPerimeter.ucrit_ls_ACrit, CType(LocAppMeasureUnit.MainLinearUnit, SellaVia.Measurement.MeasurementUnit)), True)
                    Else
                        PrintLine(g, "u</bot/crit/>", String.Empty, V(EC.InnerPerimeter.UCrit, CType(LocAppMeasureUnit.MainLinearUnit, SellaVia.Measurement.MeasurementUnit)), True)
                    End If

                    ' κ is printed with two decimals next to its min{1 + √(200/d); 2} rule.
                    PrintLine(g, "</sym/k/>", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", EC.Kappa.ToString("0.00"), True)

                    ' Slabs other than ground slabs print the resistance stress and
                    ' force. Ground slabs instead compare VRdC11 with VEd·β.
                    If Pos.Geometry.Slab.SlabType <> EnumDictionary.SlabTyp.BottomPlate Then
                        PrintLine(g, "v</bot/Rd,c,crit/>", "[ C</bot/Rd,c/>" & Dot & "</sym/k/>" & Dot & "(100" & Dot & "</sym/#114/></bot/1,crit/>" & Dot & "f</bot/ck/>)</top/1/3/>]", V(EC.InnerPerimeter.VRdCtM, CType(LocAppMeasureUnit.DistributedloadUnit, SellaVia.Measurement.MeasurementUnit)), True)
                        PrintLine(g, "V</bot/Rd,c,crit/>", "v</bot/Rd,c,crit/>" & Dot & "u</bot/crit/>" & Dot & "d", V(EC.VRdCt, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)), True)
                    Else

                        ' Sigma0 is read in N/cm² here, whatever the display unit. Only values of
                        ' at least 0.001 print the reduced-load row, and that row shows EC.VEd as
                        ' VEd,Red.
                        If Pos.Loads.StaticLoad.Sigma0(SellaVia.Measurement.Distributedload.N_cm2) >= 0.001 Then
                            PrintLine(g, "V</bot/Ed,Red/>", "V</bot/Ed/> - A</bot/crit/>" & Dot & "</sym/s/></bot/0/>", V(EC.VEd, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)), True)
                        End If

                        .OutTextRow(False)

                        ' VRdC11 is compared with VEd·β exactly, without rounding. For example,
                        ' VRdC11 300 and VEd·β 280 print ">".
                        If (EC.VRdC11 > EC.VEd * EC.BetaFactor) Then
                            stSign = ">"c
                        ElseIf (EC.VRdC11 < EC.VEd * EC.BetaFactor) Then
                            stSign = "<"c
                        Else
                            stSign = "="c
                        End If

                        stFormulaLine1 = "V</bot/Rd,c (1-1)/> = [ C</bot/Rd,c/>" & Dot & "</sym/k/>" & Dot & "(100" & Dot & "</sym/#114/></bot/1,crit/>" & Dot &
                                        "f</bot/ck/>)</top/1/3/>]" & Dot & "2d/a</bot/crit/>" & Dot & "u</bot/crit/>" & Dot & "d = " &
                                        V(EC.VRdC11, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit))

                        stFormulaLine2 = V(EC.VEd * EC.BetaFactor,
                                           CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)) &
                                           " =  </sym/g/> </bot/d/> </sym/#215/> V</bot/Ed,Red/>" & Dot & "</sym/b/>"

                        PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)

                    End If

                    .OutTextRow(False)

                    ' The sign comes from the sign of VRdMaxHDB − VEdBetaFactorA0. For example,
                    ' 500 − 520 = −20 prints "<".
                    Dim temp As Double = EC.VRdMaxHDB - EC.VEdBetaFactorA0

                    If temp < 0.0 Then
                        stSign = "<"c
                    ElseIf temp > 0.0 Then
                        stSign = ">"c
                    ElseIf temp = 0.0 Then
                        stSign = "="c
                    End If

                    ' The VRd,max row shows VRdMaxPreFactor with one decimal in front of
                    ' √(d/u0)·vRd,c·u0·d.
                    stFormulaLine1 = String.Format("V</bot/Rd,max/> = " & Format(EC.VRdMaxPreFactor, "0.0") & Dot & "</sqr/2/>d/u</bot/0/></sqr/E/>" & Dot & "v</bot/Rd,c/>" & Dot &
                                    "u</bot/0/>" & Dot & "d = " & V(EC.VRdMaxHDB, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)))

                    stFormulaLine2 = String.Format(V(EC.VEdBetaFactorA0, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)) &
                                        " = ( </sym/g/> </bot/d/> </sym/#215/> V</bot/Ed/>-A</bot/0/>" & Dot & "</sym/s/></bot/0/>)" & Dot & "</sym/b/>")

                    PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)

                    ' This branch runs only when no reinforcement is required and ErrorID is 0.
                    ' VEd·β is compared with VRdCt for slabs that are not ground slabs, and with
                    ' VRdC11 for ground slabs.
                    If (EC.IsReinforcementRequired = False And EC.ErrorID = 0) Then

                        .OutTextRow(False)
                        .OutTextRow(False)

                        If Pos.Geometry.Slab.SlabType <> EnumDictionary.SlabTyp.BottomPlate Then
                            If EC.VEdBetaFactor < EC.VRdCt Then
                                stSign = "<"c
                            Else
                                stSign = "="c
                            End If

                            stFormulaLine1 = "</sym/g/> </bot/d/>" & Dot & VEdFormat & Dot & "</sym/b/> = " & V(EC.VEdBetaFactor, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit))

                            stFormulaLine2 = String.Concat(V(EC.VRdCt, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)), " = V</bot/Rd,ct/>")
                            PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)
                        Else
                            If EC.VEdBetaFactor < EC.VRdC11 Then
                                stSign = "<"c
                            Else
                                stSign = "="c
                            End If

                            stFormulaLine1 = "</sym/g/> </bot/d/>" & Dot & VEdFormat & Dot & "</sym/b/> = " & V(EC.VEdBetaFactor, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit))

                            stFormulaLine2 = String.Concat(V(EC.VRdC11, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)), " = V</bot/Rd,ct (1-1)/>")
                            PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)

                        End If

                        .LineRow(g)
                        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                        .LineRow(g)

                        ' Rho can still exceed MaxRho here because the earlier check rounds and
                        ' allows a tolerance. For example, MaxRho 1.5 and Rho 1.5001 pass that
                        ' check (1.50 is not below 1.5000), but the approval note is printed here.
                        If EC.Rho > EC.MaxRho Then
                            .OutTextRow(g, My.Resources.InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
                        End If

                        ' The bond note is printed only for prefabricated slabs, matching the
                        ' bond proof at the end of the report.
                        If Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab Then
                            .OutTextRow(g, My.Resources.InputRessource.BondVerification)
                        End If

                        ' Keine Bügelbewehrung erforderlich
                        Exit Sub
                    End If

                    ' Any nonzero ErrorID, or VEd·β above VRdMaxHDB, prints the VRd,max,DKA
                    ' comparison with a fixed ">" and ends the proof.
                    If (EC.VEdBetaFactor > EC.VRdMaxHDB Or EC.ErrorID <> 0) Then
                        ' Nicht erfüllt
                        .OutTextRow(False)
                        .OutTextRow(False)

                        stFormulaLine1 = "</sym/g/> </bot/d/>" & Dot & VEdFormat & Dot & "</sym/b/> = " & V(EC.VEdBetaFactor, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit))

                        stSign = ">"c
                        stFormulaLine2 = String.Concat(V(EC.VRdMaxHDB, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)), " = V</bot/Rd,max,DKA/>")
                        PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)

                        .LineRow(g)
                        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                        .LineRow(g)
                        Exit Sub
                    End If

                    .OutTextRow(False)
                    .OutTextRow(False)
                    .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeter) & V(" u", "out,ef"))

                    If EC.ErrorID = 1020 Then
                        .OutTextRow(False)
                        .OutTextRow(g, String.Format(My.Resources.InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 5.5))
                        Exit Sub
                    End If

                    ' Only ground slabs print the outer-perimeter vRd,c before the required
                    ' perimeter.
                    If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
                        PrintLine(g, "v</bot/Rd,c/>", "[ C</bot/Rd,c/>" & Dot & "</sym/k/>" & Dot & "(100" & Dot & "</sym/#114/></bot/1/>" & Dot & "f</bot/ck/>)</top/1/3/>]", V(EC.OuterPerimeter.VRdCtM, CType(LocAppMeasureUnit.DistributedloadUnit, SellaVia.Measurement.MeasurementUnit)), True)
                    End If

                    ' The required perimeter is printed first. Then the row is either ended, or
                    ' the type description is appended when the governing type differs from the
                    ' outer perimeter's type. PrintLsReq follows.
                    PrintUReq(g, EC.OuterPerimeter)

                    If EC.PerimeterType = EC.OuterPerimeter.PerimeterType Then
                        .OutTextRow(False)
                    Else
                        .OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(EC.OuterPerimeter.PerimeterType))
                    End If

                    PrintLsReq(g, EC.OuterPerimeter)

                    .OutTextRow(False)

                    ' Both values are rounded to one decimal. VEd·βRed below VRdCtAHDB prints ">",
                    ' read as VRd,c,a > VEd·β, and anything else prints "=".
                    If Math.Round(EC.VEd * EC.BetaRed, 1) < Math.Round(EC.VRdCtAHDB, 1) Then
                        stSign = ">"c
                    Else
                        stSign = "="c
                    End If
                    stFormulaLine1 = "V</bot/Rd,c,a/> = v</bot/Rd,c/>" & Dot & "u</bot/out,eff/>" & Dot & "d = " & V(EC.VRdCtAHDB, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit))

                    stFormulaLine2 = V(EC.VEd * EC.BetaRed, CType(LocAppMeasureUnit.PointloadUnit, SellaVia.Measurement.MeasurementUnit)) & " = </sym/g/> </bot/d/>" & Dot & VEdFormat & Dot & "</sym/b/>"

                    PrintLine(g, stFormulaLine1, stSign, stFormulaLine2)

                    .OutTextRow(False)

                    ' A new page is started when fewer than 6 rows remain, so the anchor table
                    ' header and its rows start together.
                    If (.RowDistanceToPageEnd < 6) Then .NewPage()

                    Dim anchorCountOfDiameter As Integer
                    Dim listCount As Integer

                    .LineRow(g)
                    .OutTextRow(g, My.Resources.InputRessource.AnchorDiameter & " :", False)

                    listCount = DesignCode.ListOfAnchorDiameters.Count


                    ' Each diameter sits at tab 60 + i·15; for example, the third diameter (i = 2)
                    ' is at 90. The count loop below uses the same tabs, so each count lines up
                    ' under its diameter.
                    For i As Integer = 0 To listCount - 1
                        .OutTextRowf(g, $"</tab/{60 + i * 15}/>{DesignCode.ListOfAnchorDiameters(i).Value(LocAppMeasureUnit.SlabLinearUnit)} {CType(LocAppMeasureUnit.SlabLinearUnit, SellaVia.Measurement.MeasurementUnit).Symbol}", False)
                    Next

                    .OutTextRow(False)
                    .OutTextRow(g, My.Resources.InputRessource.SectionC & " :", False)

                    For i As Integer = 0 To listCount - 1
                        ' The count is converted with CInt. A zero or negative count prints "--"
                        ' in that column.
                        anchorCountOfDiameter = CInt(GetAnchorCountOfDiameter(DesignCode.ListOfAnchorDiameters(i), EC))

                        If anchorCountOfDiameter > 0 Then
                            .OutTextRowf(g, $"</tab/{60 + i * 15}/>{anchorCountOfDiameter.ToString}", False)
                        Else
                            .OutTextRowf(g, $"</tab/{60 + i * 15}/>{"--"}", False)
                        End If
                    Next

                    .OutTextRow(False)
                    .LineRow(g)

                    ' HDB2er3er prints both the inside and outside types. Decken, Fundamente
                    ' and Bodenplatten print only TypeIn. Any other Art prints no type line.
                    Select Case Pos.Arrangement.Art

                        Case EnumDictionary.HDBArt.HDB2er3er

                            .OutTextRow(g, My.Resources.InputRessource.TypeChosen & ":", False)
                            ' Labels sit at TabStop − 30 and the type values at TabStop − 10.
                            .OutTextRowf(g, String.Format("</tab/{0}/>{1} : </tab/{2}/>{3}", TabStop - 30, My.Resources.InputRessource.Inside, TabStop - 10, EC.TypeIn))
                            .OutTextRowf(g, String.Format("</tab/{0}/>{1} : </tab/{2}/>{3}", TabStop - 30, My.Resources.InputRessource.Outside, TabStop - 10, EC.TypeOut))

                        Case EnumDictionary.HDBArt.FürDecken, EnumDictionary.HDBArt.FürFundamente, EnumDictionary.HDBArt.FürBodenplatten
                            .OutTextRowf(g, String.Format("{0} : </tab/{1}/>{2}", My.Resources.InputRessource.TypeChosen & ":", TabStop - 10, EC.TypeIn))

                    End Select

                    ' The remaining output runs in this order: elements between, a blank row, the
                    ' VRd,sy line from the override above, then the element margin.
                    PrintElementsBetween(g, EC)

                    .OutTextRow(False)

                    PrintVRdSy(g, EC)

                    PrintElementMargin(g, EC)

                    ' The bond proof is printed for prefabricated slabs only, with page
                    ' number Page + 1.
                    If Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab Then
                        PrintBoundProof(g, Page + 1, EC.BoundProofList)
                    End If

                End With

            End If
        End If

    End Sub

#End Region

End Class
