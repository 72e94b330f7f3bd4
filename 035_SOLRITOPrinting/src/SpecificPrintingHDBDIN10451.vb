' Prints the load summary and the punching shear verification for an HDB design under DIN 1045-1,
' writing rows onto a Graphics through the inherited page frame. PrintLoads lists the input loads
' and, for single foundations, the soil pressure and critical area. PrintCalculation then works
' through the result object in a fixed order: reinforcement ratio limits, load increase factor,
' control perimeter, maximum resistance, outer perimeter, fatigue checks, the anchor table, type
' lines and closing remarks. Several branches stop after a "not realised" or final message, so
' each later section assumes the earlier checks passed. The frame's current row is shared by every
' helper, so output order follows call order, and a few steps move the row back or to a saved Y
' position.
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement

''' <summary>
''' The attribute arguments tag this printer with the HDB category and the caption "HDB + DIN
''' 1045-1".
''' </summary>
<HdbSpecificPrinting(0, "All", "HDB + DIN 1045-1", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingHDBDIN10451
    Inherits SpecificPrintingDefault

#Region "Methods"


    ''' <summary>
    ''' Each value is converted into the unit the user chose and formatted with that unit's own
    ''' format. As a result, the same load appears in kN or N depending on the settings, with the
    ''' matching symbol beside it.
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)
        Dim s As String
        Dim unit As String

        With _PageFrame
            'Quer/Durchstanz-Kraft
            s = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
            unit = locAppMeasureUnit.PointloadUnit.Symbol
            PrintLine(g, My.Resources.InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, s, unit)

            ' The dynamic line joins min and max with a slash, such as "40/100". It reuses the
            ' name of the static VEd variable and appends ",dyn" to its index, so both lines share
            ' one symbol and differ only in the subscript.
            s = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & "/" &
                Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
            unit = locAppMeasureUnit.PointloadUnit.Symbol

            PrintLine(g, My.Resources.InputRessource.DynLoad & " (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name,
                locVarNameService.Items("StaticLoad.VEd").Index & ",dyn", s, unit)

            'Lasterhöhung Statisch
            s = (1 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100).ToString("0.00")
            ' The percentage is turned into a multiplier: 10 % prints as 1.10 and 0 % as 1.00. The
            ' factor has no unit, so unit is cleared here, and that empty value is reused for the
            ' dynamic factor below.
            unit = String.Empty
            PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name,
                      locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, s, unit)

            ' Same conversion as the static factor, but the name and index come from the
            ' "DynamicLoads" key rather than "StaticLoad".
            s = (1 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100).ToString("0.00")
            PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name,
                      locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, s, unit)

            ' Soil pressure and the punching area print only for single foundations with a positive
            ' sigma0.
            If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
                If Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
                    s = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                    unit = locAppMeasureUnit.DistributedloadUnit.Symbol
                    ' The symbol and the index "0" are fixed here rather than looked up in
                    ' locVarNameService.
                    PrintLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", s, unit)
                    ' The critical area is only printed inside this branch, so it never appears
                    ' without the soil pressure line above it.
                    PrintPunchingArea(g)
                End If
            End If

            ' The seismic note is written as a plain row at the end of the load block, only for
            ' loads flagged as DIN 4149.
            If Pos.Loads.StaticLoad.IsLoadDin4149 Then
                .OutTextRow(g, My.Resources.InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Prints nothing at all, not even a blank row, when the results are missing, are of another
    ''' type, or have a critical area of zero or less.
    ''' </summary>
    Protected Overrides Sub PrintPunchingArea(ByRef g As Graphics)
        If Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is HDBDIN10451CalculationResult Then
            Dim r As HDBDIN10451CalculationResult =
                        DirectCast(Pos.Results, HDBDIN10451CalculationResult)
            If r.InnerPerimeter.ACrit > 0.0 Then
                ' Despite its name, unit holds the string built by V. It goes into the value slot
                ' of PrintLine, and the unit argument is left empty.
                Dim unit As String = V(r.InnerPerimeter.ACrit, locAppMeasureUnit.AsSurfaceUnit, True, "")
                PrintLine(g, My.Resources.InputRessource.PunchingArea, "A", "crit", unit, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' All output requires an HDBDIN10451CalculationResult, so any other result type prints an
    ''' empty calculation page. Rho failures return first. After that the inner perimeter comparison
    ''' decides whether the page ends there, fails there, or continues to the outer perimeter and
    ''' the anchor table.
    ''' </summary>
    Public Overrides Sub PrintCalculation(ByVal g As Graphics, ByVal Page As Integer)

        Dim r As HDBDIN10451CalculationResult = Nothing
        Dim s1, s2 As String
        Dim value, EndValue As Double
        Dim value1, k, anchorCount As Integer
        ' ch starts as a space and is reused for every relation symbol on the page, so each
        ' comparison must set it before it is printed.
        Dim ch As Char = " "c

        If Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is HDBDIN10451CalculationResult Then
            r = DirectCast(Pos.Results, HDBDIN10451CalculationResult)

            With _PageFrame

                'Vorhandener Längsbwehrungsgrad größer als maximal geforderter
                If Math.Round(r.MaxRho, 2) < r.Rho - 0.0001 Then
                    .OutTextRow(False)
                    .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted,
                                 r.Rho, r.MaxRho))
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    ' The failure line is framed by two rule rows, and nothing after it is printed
                    ' for this result.
                    Return
                End If

                'Forderung Rho nach §10.5.2
                If Math.Round(r.MinRhoMoments, 2) > r.Rho + 0.0001 Then
                    ' PrintComment10529 prints the minimum moment text, which applies because Rho
                    ' is below MinRhoMoments, plus the edge note if flagged. Only then does the
                    ' failure line follow and the page end.
                    PrintComment10529(g, r)
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Return
                End If

                'Beta berechnen
                If r.IsLEFVisible Then

                    ' The heading names the source of beta only for the approval and the Heft 525
                    ' options. Any other inner option prints no heading here.
                    Select Case Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)().InnerOptions
                        Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.HDB_Zulassung
                            .OutTextRowf(g, U(My.Resources.InputRessource.DeterminationOfLoadIncreaseFactor) & S("b") & " " & My.Resources.InputRessource.HDBApproval)

                        Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.Heft_525
                            .OutTextRowf(g, U(My.Resources.InputRessource.DeterminationOfLoadIncreaseFactor) & S("b") & " " & My.Resources.InputRessource.Book525)
                    End Select

                    ' With moments, Mx and My are shown and e is given as the formula on the
                    ' resultant moment over VEd. Without moments, only the value of e is printed.
                    If Pos.Loads.StaticLoad.IsMoment Then
                        .OutTextRowf(g, String.Format("{0} = {1}    {2} = {3}",
                                     V("StaticLoad.Mx"), String.Format("{0} {1}", Pos.Loads.StaticLoad.Mx(locAppMeasureUnit.PointmomentUnit).
                                              ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointmomentUnit)),
                                                                       locAppMeasureUnit.PointmomentUnit.Symbol),
                                     V("StaticLoad.My"), String.Format("{0} {1}", Pos.Loads.StaticLoad.M_Y(locAppMeasureUnit.PointmomentUnit).
                                                  ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointmomentUnit)),
                                                                      locAppMeasureUnit.PointmomentUnit.Symbol)))
                        PrintLine(g, "e", "</sqr/2/>" & V("StaticLoad.Mx") & "² + " & V("StaticLoad.My") & "²</sqr/E/> / V</bot/Ed/>",
                                  V(r.LoadIncreaseResults.E, locAppMeasureUnit.MainLinearUnit, True, ""), True)

                    Else
                        PrintLine(g, "e", String.Empty, V(r.LoadIncreaseResults.E, locAppMeasureUnit.MainLinearUnit, True, ""), True)

                    End If

                    .OutTextRow(False)
                    .OutTextRowf(g, "c</bot/x/> = " & V(r.LoadIncreaseResults.Cx, locAppMeasureUnit.MainLinearUnit, True, "") & "    " &
                            "c</bot/y/> = " & V(r.LoadIncreaseResults.Cy, locAppMeasureUnit.MainLinearUnit, True, ""))

                    ' For unit cases 5, 6 and 7, cß is printed directly. Every other case shows
                    ' the combined formula from cx and cy, then a separate cß line. Both lines
                    ' carry the same value r.LoadIncreaseResults.C.
                    If Pos.Common.UnitCase = 5 OrElse Pos.Common.UnitCase = 6 OrElse Pos.Common.UnitCase = 7 Then
                        .OutTextRow(False)
                        .OutTextRowf(g, "c</bot/ß/> = " & V(r.LoadIncreaseResults.C, locAppMeasureUnit.MainLinearUnit, True, ""))
                    Else
                        .OutTextRowf(g, String.Format("c = {0}{1}{2}{3}", "</sqr/2/>" & Format(0.5, "0.0"), Dot, "(c</bot/x/>²+c</bot/y/>²)</sqr/E/> =",
                                V(r.LoadIncreaseResults.C, locAppMeasureUnit.MainLinearUnit, True, "")))

                        PrintLine(g, "c</bot/ß/>", String.Empty, V(r.LoadIncreaseResults.C, locAppMeasureUnit.MainLinearUnit, True, ""), True)

                    End If
                    .OutTextRow(False)
                    ' PrintBeta picks the beta formula from the unit case and the inner option.
                    PrintBeta(g, r)
                    .OutTextRow(False)

                End If
                '---------------------------------------------------------------------------------------------

                .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", "crit"))


                ' When the governing perimeter type differs from the inner perimeter's own type,
                ' the reason is printed first: e, c or both compared with three times dm. Unit
                ' cases 2 and 6 show the e condition, 3 shows the c condition, and 4 and 7 show
                ' both. Other cases print only the colon and the type text.
                If r.PerimeterType <> r.InnerPerimeter.PerimeterType Then

                    Select Case Pos.Common.UnitCase
                        Case 2, 6
                            .OutTextRowf(g, "e > 3 " & V("Slab.dm"), False)
                        Case 3
                            .OutTextRowf(g, "c > 3 " & V("Slab.dm"), False)
                        Case 4, 7
                            .OutTextRowf(g, "c > 3 " & V("Slab.dm") & "; e > 3 " & V("Slab.dm"), False)

                    End Select

                    ' Writing at the frame's current X on the current row makes the type text
                    ' follow the condition printed just before it.
                    .OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(r.InnerPerimeter.PerimeterType))

                End If


                PrintLine(g, "u</bot/crit/>", String.Empty, V(r.InnerPerimeter.UCrit, locAppMeasureUnit.MainLinearUnit, True, ""), True)

                'k Berechnung
                .OutTextRowf(g, String.Format("</sym/{0}/> = </ITA/{1}/> {{ 1 + </sqr/2/>200/{2}[{3}] </sqr/E/> ; 2 }} = {4}",
                             "k", "min", "d", "mm", r.Kappa.ToString("0.00")))

                ' The threshold is tested in kN/m² whatever unit is displayed. It is the same test
                ' used at the s2 choice below, so the reduced VEd line and the "V Ed,red" label
                ' always appear together.
                If Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) >= 0.001 Then
                    PrintLine(g, "V</bot/Ed,Red/>", "V</bot/Ed/> - " & Format(0.5, "0.0") & Dot &
                              "A</bot/crit/>" & Dot & "</sym/s/></bot/0/>", V(r.VEd, locAppMeasureUnit.PointloadUnit, True, ""), True)
                End If

                ' The resistance per unit length uses the line load unit. The total on the next
                ' line multiplies it by ucrit and so uses the point load unit.
                PrintLine(g, "v</bot/Rd,ct,crit/>", "[" & Format(0.14, "0.00") & "</sym/k/>" & Dot & "(100" & Dot & "</sym/#114/></bot/1,crit/>" &
                                Dot & "f</bot/ck/>)</top/1/3/>]" & Dot & "d", V(r.InnerPerimeter.VRdCtM, locAppMeasureUnit.LineloadUnit, True, ""), True)

                PrintLine(g, "V</bot/Rd,ct,crit/>", "v</bot/Rd,ct,crit/>" & Dot &
                          "u</bot/crit/>", V(r.VRdCt, locAppMeasureUnit.PointloadUnit, True, ""), True)

                '----------------------------------------------------------------------------------
                .OutTextRow(False)

                ' The relation symbol is taken from the sign of VRdMaxHDB minus VEdBetaFactor,
                ' with an exact comparison. A NaN difference matches no branch, and ch then keeps
                ' its current value.
                value = r.VRdMaxHDB - r.VEdBetaFactor
                If value < 0 Then
                    ch = "<"c
                ElseIf value > 0 Then
                    ch = ">"c
                ElseIf value = 0 Then
                    ch = "="c
                End If

                ' The left side shows the pre-factor to one decimal, the formula and VRdMaxHDB.
                ' The right side, built below, shows VEdBetaFactor labelled with either the
                ' reduced or the plain VEd.
                s1 = "V</bot/Rd,max,DKA/> = " & r.PreFactorVRdmax.ToString("0.0") & Dot & "v</bot/Rd,ct,crit/>" & Dot &
                     "u</bot/crit/> = " & V(r.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True, "")

                If Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) >= 0.001 Then
                    s2 = V(r.VEdBetaFactor, locAppMeasureUnit.PointloadUnit, True, "") & " = V</bot/Ed, red/>" & Dot & "</sym/b/>"
                Else
                    s2 = V(r.VEdBetaFactor, locAppMeasureUnit.PointloadUnit, True, "") & " = V</bot/Ed/>" & Dot & "</sym/b/>"
                End If

                PrintLine(g, s1, ch, s2)

                '-----------------------------------------------------------------------------------
                If (r.ErrorID = 0 And Not r.IsReinforcementRequired) OrElse r.IsConstructiveDIN4149 Then
                    .OutTextRow(False)
                    .OutTextRow(False)

                    ' The symbol is "<" when VEdBetaFactor is below VRdCt, otherwise "=".
                    If r.VEdBetaFactor < r.VRdCt Then
                        ch = "<"c
                    Else
                        ch = "="c
                    End If
                    s1 = VEdFormat & Dot & "</sym/b/> = " & V(r.VEdBetaFactor, locAppMeasureUnit.PointloadUnit, True, "")
                    s2 = V(r.VRdCt, locAppMeasureUnit.PointloadUnit, True, "") & " = V</bot/Rd,ct/>"
                    PrintLine(g, s1, ch, s2)

                    .LineRow(g)
                    'DIN 4149 Fall:

                    If r.IsConstructiveDIN4149 Then
                        .OutTextRow(g, My.Resources.InputRessource.DIN4149)

                    Else
                        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                    End If

                    ' Reached only in the narrow band the first Rho check tolerates. For example,
                    ' MaxRho 1.498 rounds to 1.50, and Rho 1.499 is not rejected but is still
                    ' greater than MaxRho, so the approval note prints.
                    If r.Rho > r.MaxRho Then
                        .OutTextRow(g, My.Resources.InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
                    End If

                    If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then
                        .OutTextRow(g, My.Resources.InputRessource.BondVerification)
                    End If

                    .LineRow(g)

                    PrintComment10529(g, r)

                    ' In the DIN 4149 case the row counter steps back two rows and printing
                    ' continues into the anchor table and remarks. The plain no-reinforcement case
                    ' ends the page here.
                    If r.IsConstructiveDIN4149 Then
                        .Row -= 2
                    Else
                        Return
                    End If

                ElseIf r.VEdBetaFactor > r.VRdMaxHDB Or r.ErrorID <> 0 Then
                    .OutTextRow(False)
                    .OutTextRow(False)

                    s1 = VEdFormat & Dot & "</sym/b/> = " & V(r.VEdBetaFactor, locAppMeasureUnit.PointloadUnit, True, "")
                    s2 = V(r.VRdMaxHDB, locAppMeasureUnit.PointloadUnit, True, "") & " = V</bot/Rd,max,DKA/>"
                    PrintLine(g, s1, ">"c, s2)

                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Return
                End If

                .OutTextRow(False)
                'Hier Dynamisches V berechnen
                If Pos.Geometry.Slab.SlabType <> EnumDictionary.SlabTyp.PrefabricatedSlab AndAlso Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 0.001 Then
                    PrintDynLoadUCrit(g, r)
                    .OutTextRow(False)

                End If

                ' In the constructive DIN 4149 case there is no outer perimeter section and no
                ' resistance comparison, only the table and remarks.
                If Not r.IsConstructiveDIN4149 Then
                    .OutTextRowf(g, U(My.Resources.InputRessource.AtTheOuterPerimeter) & V(" u", "a"))

                    ' Error 1020 leaves the method right after the outer perimeter heading, with
                    ' the message built from 550 / 100.
                    If r.ErrorID = 1020 Then
                        .OutTextRow(False)
                        .OutTextRow(g, String.Format(My.Resources.InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 550 / 100))
                        Exit Sub
                    End If

                    ' Required and available ua are compared exactly. The row is left open, so the
                    ' perimeter type text or the end of row follows on the same line.
                    value = r.OuterPerimeter.UReq
                    If value < r.OuterPerimeter.UAvailable Then
                        ch = "<"c
                    ElseIf value > r.OuterPerimeter.UAvailable Then
                        ch = ">"c
                    Else
                        ch = "="c
                    End If

                    s1 = My.Resources.InputRessource.Required & " u</bot/a/> = " & V(r.OuterPerimeter.UReq, locAppMeasureUnit.MainLinearUnit, True, "")
                    s2 = V(r.OuterPerimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True, "") & " = " & My.Resources.InputRessource.Available & " u</bot/a/>"
                    .OutTextRowf(g, String.Format("{0} {1} {2}", s1, ch, s2), False)

                    If r.PerimeterType = r.OuterPerimeter.PerimeterType Then
                        .OutTextRow(False)
                    Else
                        '-------------------------------------------------------
                        .OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(r.OuterPerimeter.PerimeterType))
                    End If

                    ' LsReq is rounded to a whole number before the comparison. Math.Round rounds
                    ' half to even, so 24.5 gives 24 and 25.5 gives 26. With an available ls of
                    ' 25, a required 24.6 prints "=".
                    value = Math.Round(r.OuterPerimeter.LsReq)
                    If value < r.OuterPerimeter.LsAvailable Then
                        ch = "<"
                    ElseIf value > r.OuterPerimeter.LsAvailable Then
                        ch = ">"
                    Else
                        ch = "="
                    End If

                    ' Under DIN 4149, when LsReq does not exceed 3.5·h by more than 0.001, the
                    ' line compares ls with 3.5·h instead. For example, h = 20 gives 70, and an
                    ' available ls of 72 gives a difference of 2 and " > ". A difference inside
                    ' ±0.01 that is not exactly zero leaves op empty.
                    If Pos.Loads.StaticLoad.IsLoadDin4149 AndAlso Not (r.OuterPerimeter.LsReq > 3.5 * Pos.Geometry.Slab.h.Value(locAppMeasureUnit.MainLinearUnit) + 0.001) Then

                        Dim op As String = String.Empty
                        Dim _3div5 As Double = 3.5 * Pos.Geometry.Slab.h.Value(locAppMeasureUnit.MainLinearUnit)
                        Dim difference As Double = r.OuterPerimeter.LsAvailable - _3div5

                        If difference < -0.01 Then
                            op = " < "
                        ElseIf difference > 0.01 Then
                            op = " > "
                        ElseIf difference = 0 Then
                            op = " = "
                        End If

                        ' Placeholder order: {7} available label, {0} r.ls, {4} unit symbol, {5}
                        ' op, {6} required label, {1} 3.5, {2} Dot, {3} 3.5·h.
                        .OutTextRowf(g, String.Format("{7} ls = {0:0.0} {4} {5} {6} ls = {1:0.0}{2}h = {3:0.0} {4} (DIN 4149)",
                                     r.ls, 3.5, Dot, _3div5,
                                     locAppMeasureUnit.MainLinearUnit.Symbol,
                                     op, My.Resources.InputRessource.Required, My.Resources.InputRessource.Available))

                    Else
                        s1 = My.Resources.InputRessource.Required & " l</bot/s/> = " & V(r.OuterPerimeter.LsReq, locAppMeasureUnit.MainLinearUnit, True, "")
                        s2 = V(r.OuterPerimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True, "") & " = " & My.Resources.InputRessource.Available & " l</bot/s/>"

                        PrintLine(g, s1, ch, s2)
                    End If

                    ' PrintBetaRed prints beta red from the same calc option that chose the beta
                    ' heading above.
                    PrintBetaRed(g, Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)(), r)

                    PrintLine(g, "</sym/k/></bot/a/>", "</ITA/max/> { 1/(1+" & Format(0.1, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(0.714, "0.000") & " } = ",
                              r.Ka.ToString("0.000"), True)


                    'Uberprüfung Tragfähigkeit mit Beta reduziert
                    .OutTextRow(False)

                    ' Both sides are rounded to one decimal. VRd,cta stands on the left, so ">" is
                    ' printed when the load side VEd·βred is smaller, and "=" otherwise.
                    If Math.Round(r.VEd * r.BetaRed, 1) < Math.Round(r.VRdCtAHDB, 1) Then
                        ch = ">"
                    Else
                        ch = "="
                    End If

                    s1 = "V</bot/Rd,cta/> = v</bot/Rd,ct/>" & Dot & "</sym/k/></bot/a/>" & Dot & "u</bot/a/> = " & V(r.VRdCtAHDB, locAppMeasureUnit.PointloadUnit, True, "")
                    ' The product VEd·βred is built here from r.VEd and r.BetaRed and is not read
                    ' from the result.
                    s2 = V(r.VEd * r.BetaRed, locAppMeasureUnit.PointloadUnit, True, "") & " = " & VEdFormat & Dot & "</sym/b/></bot/red/>"
                    PrintLine(g, s1, ch, s2)


                End If

                If Pos.Geometry.Slab.SlabType <> EnumDictionary.SlabTyp.PrefabricatedSlab AndAlso Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 0.001 Then
                    .OutTextRow(False)
                    PrintDynLoadUA(g, r)

                End If


                ' A failed bond proof on a prefabricated slab stops the printout before the anchor table.
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab And Not r.BoundProofIsSuccess Then
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.BondVerification.TheBondCanNotBeGuaranteed)
                    .LineRow(g)
                    Return
                End If

                ' With fewer than six rows left, a new page starts so the anchor table does not
                ' begin at the foot of the page.
                If .RowDistanceToPageEnd < 6 Then
                    .NewPage()
                End If

                'Maßliche Darstellungen
                '-----------------------------------------
                .LineRow(g)

                ' The first column of the anchor table sits 103 units left of the client width,
                ' and each further diameter is 15 units to the right. For example, a width of 180
                ' puts the columns at 77, 92, 107 and so on.
                EndValue = -103 + .ClientBound.Width

                .OutTextRow(g, My.Resources.InputRessource.AnchorDiameter & " :", False)
                ' Both table rows loop over the same count of DesignCode.ListOfAnchorDiameters, so
                ' the counts line up under their diameters.
                anchorCount = DesignCode.ListOfAnchorDiameters.Count
                For k = 0 To anchorCount - 1
                    .OutTextRowf(g, String.Format("</tab/{0}/>{1} {2}", EndValue + 15 * k,
                                 DesignCode.ListOfAnchorDiameters(k).Value(locAppMeasureUnit.SlabLinearUnit), locAppMeasureUnit.SlabLinearUnit.Symbol), False)
                Next k
                .OutTextRow(False)

                .OutTextRow(g, My.Resources.InputRessource.SectionC & " :", False)

                For k = 0 To anchorCount - 1
                    ' The count comes back as text and is converted with CInt. A value of zero or
                    ' less prints as "--" in that column.
                    Dim result4 As String = GetAnchorCountOfDiameter(DesignCode.ListOfAnchorDiameters(k), r)
                    value1 = CInt(result4)
                    If value1 > 0 Then
                        .OutTextRowf(g, String.Format("</tab/{0}/>{1}", EndValue + 15 * k, value1.ToString()), False)
                    Else
                        .OutTextRowf(g, String.Format("</tab/{0}/>{1}", EndValue + 15 * k, "--"), False)

                    End If

                Next k

                .OutTextRow(False)
                .LineRow(g)
                ' HDB2er3er prints inner and outer types, and the other three listed kinds print
                ' TypeIn only. Any other arrangement prints no type line.
                Select Case Pos.Arrangement.Art
                    Case EnumDictionary.HDBArt.HDB2er3er
                        .OutTextRow(g, My.Resources.InputRessource.TypeChosen & ":", False)
                        ' Labels sit at TabStop minus 30 and values at TabStop minus 10, so the
                        ' inside and outside types align under each other.
                        .OutTextRowf(g, String.Format("</tab/{0}/>{1} : </tab/{2}/>{3}",
                            TabStop - 30, My.Resources.InputRessource.Inside, TabStop - 10, r.TypeIn))

                        .OutTextRowf(g, String.Format("</tab/{0}/>{1} : </tab/{2}/>{3}",
                            TabStop - 30, My.Resources.InputRessource.Outside, TabStop - 10, r.TypeOut))

                    Case EnumDictionary.HDBArt.Längsschiene, EnumDictionary.HDBArt.HDB_F, EnumDictionary.HDBArt.Einzeldübel
                        .OutTextRowf(g, String.Format("{0} : </tab/{1}/>{2}",
                            My.Resources.InputRessource.TypeChosen & ":", TabStop - 10, r.TypeIn))

                End Select

                PrintElementsBetween(g, r)

                ' The steel resistance line is skipped for the constructive DIN 4149 case. A
                ' dynamic VEdMax above 0.001 kN selects the variant that also checks the dynamic
                ' range.
                If Not r.IsConstructiveDIN4149 Then
                    .OutTextRow(False)

                    If Pos.Loads.DynamicLoad.VEdMax(Pointload.kN) > 0.001 Then
                        PrintVRdSyDyn(g, r)
                    Else
                        PrintVRdSy(g, r)
                    End If

                End If

                '---------------------------------------------------------------------------------------------
                PrintComment10529(g, r)
                '---------------------------------------------------------------------------------------------
                PrintRemHDBF(g, r)

                'Slab margin 
                '---------------------------------------------------------------------------------------------

                PrintElementMargin(g, r)

                ' Fall Statische Berechnung nach DIN4149 Bemerkung

                If Pos.Loads.StaticLoad.IsLoadDin4149 Then
                    PrintComment_DIN4149(g, r)

                End If

                ' The bold notice prints only for ha from 85 up to but not including 125. For
                ' example, 100 prints it and 125 does not.
                If r.ha < 125 And r.ha >= 85 Then
                    .OutTextRow(False)
                    .OutTextRowf(g, String.Format("</BOLD/{0}/>",
                                                   My.Resources.InputRessource.AttentionSpecialAnchorLengthPleaseContactDalnonoCompany))
                End If
                PrintComment133212(g)

                If r.IsDynConstructiveSOLRITO Then
                    .OutTextRow(False)
                    .OutTextMultiRowf(g, My.Resources.InputRessource.AccordingToDIN10451Para1084IsAfterFatigeDesign)
                End If

                ' Quality marks come after all remarks, so their images land below the last text
                ' row.
                PrintQualityMarks(g, Page, r)

                'Bondverification for prefabricated slabs
                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then
                    ' The bond proof receives the next page number and the result's proof list.
                    PrintBoundProof(g, Page + 1, r.BoundProofList)
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Prints only when reinforcement is required or the result is constructive under DIN 4149, and
    ''' only when the culture name contains "de-", as in "de-DE". Two fixed lines are printed, then
    ''' up to three images in a row starting at the Y position captured before the text.
    ''' </summary>
    Private Sub PrintQualityMarks(g As Graphics, Page As Integer, results As HDBDIN10451CalculationResult)
        With _PageFrame

            If (results.IsReinforcementRequired Or results.IsConstructiveDIN4149) And
                    Threading.Thread.CurrentThread.CurrentCulture.Name.Contains("de-") Then
                Dim p As System.Drawing.Point = New Point(CInt(.Current.X), CInt(.Current.Y))

                ' On a page break, the images' Y is set one row height above the new current Y.
                ' Otherwise a blank row is added and the Y captured beforehand is kept.
                If .RowDistanceToPageEnd < 5 Then
                    .NewPage()
                    p.Y = CInt(.Current.Y - .HeightRow)
                Else
                    .OutTextRow(False)
                End If

                .OutTextRow(g, "Das in der Statik berechnete Produkt der Dalnono GmbH")
                ' The image row starts 15 units to the right of the frame's X position after the
                ' first text line.
                p.X = CInt(.Current.X) + 15

                .OutTextRow(g, "beinhaltet die folgenden Qualitätststandards:")

                ' Images are drawn only when the current row is on the page being rendered, so
                ' they do not land on a Graphics meant for another page.
                If .Page = .PageOfRow(.Row) Then

                    ' Each image keeps its aspect ratio at a fixed width. At width 10, a 300×150
                    ' bitmap is drawn 10×5. The third image uses width 9.
                    g.DrawImage(My.Resources.Resources.UZ_HDB_300,
                    New System.Drawing.RectangleF(p.X, p.Y, 10, 10 * My.Resources.Resources.UZ_HDB_300.Height / My.Resources.Resources.UZ_HDB_300.Width))
                    p.X += 15

                    g.DrawImage(My.Resources.Resources.UZ_HDB264_300,
                        New System.Drawing.RectangleF(p.X, p.Y, 10, 10 * My.Resources.Resources.UZ_HDB264_300.Height / My.Resources.Resources.UZ_HDB264_300.Width))
                    p.X += 15

                    g.DrawImage(My.Resources.Resources.RAL_6582,
                        New System.Drawing.RectangleF(p.X, p.Y, 9, 9 * My.Resources.Resources.RAL_6582.Height / My.Resources.Resources.RAL_6582.Width))
                End If

                ' The row moves 20 units below the image Y whether or not the images were drawn.
                .SetRowAtCurrentY(p.Y + 20)

            End If
        End With
    End Sub

    ''' <summary>
    ''' The note applies only to HDB_F arrangements and reads the rails from the arrangement
    ''' service, not from Pos.
    ''' </summary>
    Protected Sub PrintRemHDBF(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        ' nicht in Program.si verwendet , deshalb wird die Bemarkung nur noch in der Statik gedruckt
        '-----------------------------------------

        If Pos.Arrangement.Art = EnumDictionary.HDBArt.HDB_F Then

            ' The rails come from the service container. The guard relies on a nonzero Count
            ' converting to True.
            Dim arrangement As IArrangementService = ServiceContainer.GetService(Of IArrangementService)()

            If arrangement IsNot Nothing AndAlso arrangement.StudRailList IsNot Nothing AndAlso
                    arrangement.StudRailList.Count Then

                ' Sums the anchor distances of the first element of the first rail only, which
                ' requires that element to exist.
                Dim dist As Double = 0

                For k As Integer = 0 To arrangement.StudRailList(0).Elements(0).Anchors.Count - 1
                    dist += arrangement.StudRailList(0).Elements(0).Anchors(k).Distance
                Next k

                ' A total distance above 950 adds the multi-row note about the diameter.
                If dist > 950 Then
                    PageFrame.OutTextRow(False)
                    PageFrame.OutTextMultiRowf(g, My.Resources.InputRessource.InDegorationOfTheStaticRequirementsTheDiameter)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Two independent notes, either of which may print: the minimum moments when Rho is below
    ''' MinRhoMoments, and the free edge reinforcement when IsDIN10529 is set.
    ''' </summary>
    Protected Sub PrintComment10529(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)

        With PageFrame
            '----------------------------------------------------------------------------------
            If (results.Rho < results.MinRhoMoments) Then
                .OutTextRow(False)
                ' Each ratio is followed by its product with dm in cm, then the text "cm²/m"; for
                ' example, 0.5 with dm 20 gives 10. VB strings have no escapes, so a literal
                ' backslash-n in the resource text is swapped for "|" and split into rows. Any "|"
                ' already in the text splits as well.
                Dim ls As String() = String.Format(My.Resources.InputRessource.MinimumMoments, results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm.Value(Linear.cm),
                                           results.MinRhoMomentsY, results.MinRhoMomentsY * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For k As Integer = 0 To ls.Length - 1
                    .OutTextRowf(g, ls(k))
                Next
            End If

            If results.IsDIN10529 Then

                .OutTextRow(False)

                ' The spacing limit of 100 mm is passed as a fixed value, not read from the slab.
                .OutTextRowf(g, My.Resources.InputRessource.FollowingDIN10451SpecialEdgeReinforcement _
                                 & V(" s", " w") & U(" < ") & V(100, Linear.mm, True, ""))

                .OutTextRowf(g, My.Resources.InputRessource.NecassaryAlongFreeEdge)
            End If
        End With


    End Sub

    ''' <summary>
    ''' Prints the seismic heading, a comparison of the existing and minimum ratios in per mille,
    ''' and a closing multi-row note.
    ''' </summary>
    Private Sub PrintComment_DIN4149(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)

        Dim op As String = String.Empty
        With PageFrame


            .OutTextRow(False)
            ' DIN4149
            .OutTextRow(g, My.Resources.InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)
            ' The symbol is chosen with a ±0.01 band. For example, 1.25 against 1.20 gives " > ",
            ' while a difference of 0.005 leaves op empty between the two numbers.
            Dim difference As Double = results.vorhRohDIN4149 - results.minRohDIN4149

            If difference < -0.01 Then
                op = " < "
            ElseIf difference > 0.01 Then
                op = " > "
            ElseIf difference = 0 Then
                op = " = "
            End If

            .OutTextRowf(g, "</SYM/#114/></BOT/DIN 4149/> = " &
                     Format(results.vorhRohDIN4149, "0.00") & " ‰ " & op & Format(
                     results.minRohDIN4149, "0.00") & " ‰  = min </SYM/#114/></BOT/DIN 4149/>")


            .OutTextRow(False)
            .OutTextMultiRowf(g, My.Resources.InputRessource.ToCarryTheAlternatingMomentsAndToEnsure)

        End With

    End Sub

    ''' <summary>
    ''' Unit cases 1 and 5 print only the beta value under the load increase label. Otherwise the
    ''' approval option prints the exponent formula and any other option, or no option at all,
    ''' prints max{1+e/cß; 1.1}. BetaFactor is always the printed value, to two decimals.
    ''' </summary>
    Protected Sub PrintBeta(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        Dim Zulassung As String = Nothing

        If Pos.Common.UnitCase = 1 Or Pos.Common.UnitCase = 5 Then
            PrintLine(g, V("StaticLoad.LoadIncreasePercent"), String.Empty, results.BetaFactor.ToString("0.00"), True)
        Else
            If Not Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)() Is Nothing AndAlso
                Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)().InnerOptions =
                            HDBDIN1045_1CalcOption.InnerPerimeterOptions.HDB_Zulassung Then
                Dim fa As Double

                ' The divisor shown in the approval formula is 1.09 for unit cases 4, 7 and 8, and
                ' 1.25 for the rest.
                If Pos.Common.UnitCase = 4 OrElse Pos.Common.UnitCase = 7 OrElse Pos.Common.UnitCase = 8 Then
                    fa = 1.09
                Else
                    fa = 1.25
                End If

                PrintLine(g, "</sym/b/>", "</ITA/max/> { </sqr/5/>1+(e/(" & fa.ToString("0.00") & Dot &
                    "c</bot/ß/>))</top/5/></sqr/E/>" & Dot &
                    "(c</bot/x/>/c</bot/y/>)</top/(" & Format(0.15, "0.00") & "e/cß)/> ; " & Format(1, "0.0") & " }", results.BetaFactor.ToString("0.00"), True)

            Else
                PrintLine(g, "</sym/b/>", "</ITA/max/> { 1+e/c</bot/ß/> ; " & 1.1.ToString("0.0") & " }", results.BetaFactor.ToString("0.00"), True)
            End If
        End If

        _PageFrame.OutTextRowf(g, Zulassung)
    End Sub

    ''' <summary>
    ''' Unit cases 1 and 5 print βred as equal to β and return before the options are read. After
    ''' that, the inner option decides, and for the DIN 1045 inner option the outer option decides.
    ''' </summary>
    Protected Sub PrintBetaRed(ByRef g As Graphics, options As ICalcOption, results As SOLRITO.Contracts.Calculation.IDefaultResult)

        If Pos.Common.UnitCase = 1 Or Pos.Common.UnitCase = 5 Then
            PrintLine(g, "</sym/b/></bot/red/>", "</sym/b/>", results.BetaFactor.ToString("0.00"), True)
            Return
        End If

        If results IsNot Nothing AndAlso options IsNot Nothing AndAlso TypeOf options Is HDBDIN1045_1CalcOption Then

            Dim co As HDBDIN1045_1CalcOption = DirectCast(options, HDBDIN1045_1CalcOption)

            Select Case co.InnerOptions

                ' Under DIN 1045 inner design, the outer option picks the approval formula, the
                ' Heft 525 formula, or βred = β with BetaFactor as its value.
                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.DIN1045
                    Select Case co.OuterOptions
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.HDB_Zulassung
                            ' The approval formula shows 0.20 for unit cases 4 and 7 and 0.15 for
                            ' the rest. The same split appears for the approval inner option and
                            ' in PrintBetaDynRed.
                            If Pos.Common.UnitCase = 4 OrElse Pos.Common.UnitCase = 7 Then
                                PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                                      "</sym/b/>/(1+" & Format(0.2, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                                       results.BetaRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)
                            Else

                                PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                                     "</sym/b/>/(1+" & Format(0.15, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                                      results.BetaRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)
                            End If
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.Heft_525
                            ' The Heft 525 formula puts the numeric BetaFactor into the formula
                            ' text and prints BetaRed as the result.
                            PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(results.BetaFactor, "0.00") &
                                   "/(1+" & Format(0.1, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1.1, "0.0") & " }",
                                    results.BetaRed.ToString("0.00") & " (Heft 525)", True)
                        Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.DIN1045
                            PrintLine(g, "</sym/b/></bot/red/>", "</sym/b/>", results.BetaFactor.ToString("0.00"), True)

                    End Select

                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.HDB_Zulassung
                    If Pos.Common.UnitCase = 4 OrElse Pos.Common.UnitCase = 7 Then
                        PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                         "</sym/b/>/(1+" & Format(0.2, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                          results.BetaRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)

                    Else
                        PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                                    "</sym/b/>/(1+" & Format(0.15, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                                      results.BetaRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)
                    End If
                Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.Heft_525
                    PrintLine(g, "</sym/b/></bot/red/>", "</ITA/max/> { " & Format(results.BetaFactor, "0.00") &
                   "/(1+" & Format(0.1, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1.1, "0.0") & " }",
                    results.BetaRed.ToString("0.00") & " (Heft 525)", True)


            End Select

        End If

    End Sub

    ''' <summary>
    ''' The formula is chosen by the dynamic basis of the result. A basis outside the three listed
    ''' cases prints nothing.
    ''' </summary>
    Protected Sub PrintBetaDynRed(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        Select Case results.BaseDyn

            Case EnumDictionary.QdynBasis.ZUL

                If Pos.Common.UnitCase = 4 OrElse Pos.Common.UnitCase = 7 Then
                    PrintLine(g, "</sym/b/></bot/dyn, red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                             "</sym/b/></bot/dyn/>/(1+" & Format(0.2, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                             results.BetaDynRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)
                Else
                    PrintLine(g, "</sym/b/></bot/dyn, red/>", "</ITA/max/> { " & Format(1.17, "0.00") & Dot &
                              "</sym/b/></bot/dyn/>/(1+" & Format(0.15, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1, "0.0") & " }",
                              results.BetaDynRed.ToString("0.00") & " " & My.Resources.InputRessource.HDBApproval, True)
                End If


            Case EnumDictionary.QdynBasis.Heft525
                PrintLine(g, "</sym/b/></bot/dyn, red/>", "</ITA/max/> { " & Format(results.BetaFactor, "0.00") &
                          "/(1+" & Format(0.1, "0.00") & Dot & "l</bot/s/>/d</bot/m/>) ; " & Format(1.1, "0.0") & " }",
                          results.BetaDynRed.ToString("0.00") & " (Heft 525)", True)
            Case EnumDictionary.QdynBasis.DIN_1045_1
                ' The DIN 1045-1 basis prints BetaFactor as the value, not BetaDynRed.
                PrintLine(g, "</sym/b/></bot/dyn, red/>", "</sym/b/></bot/dyn/>", results.BetaFactor.ToString("0.00"), True)

        End Select

    End Sub

    ''' <summary>
    ''' Both values are rounded to two decimals before they are subtracted, so the symbol matches
    ''' the printed numbers. For example, 0.854 and 0.846 both print as 0.85 and give "=".
    ''' </summary>
    Protected Sub PrintDynLoadUCrit(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        Dim ch As Char
        Dim s1, s2 As String

        Dim value3 As Double = Math.Round(Math.Round(results.DynUCritValue1, 2) - Math.Round(results.DynUCritValue2, 2), 2)
        If value3 < 0.0 Then
            ch = "<"
        ElseIf value3 > 0.0 Then
            ch = ">"
        Else
            ch = "="
        End If

        s1 = "</sym/b/>" & Dot & "V</bot/Ed,max/>/V</bot/rd,ct,crit/> = " &
                       results.DynUCritValue1.ToString("0.00")

        s2 = results.DynUCritValue2.ToString("0.00") &
             " = </ITA/min/> { " & Format(0.5, "0.0") & "+" & Format(0.45, "0.00") & "</sym/b/>" & Dot & "V</bot/Ed,min/> / V</bot/rd,ct,crit/> ; " &
             Format(0.9, "0.0") & " }"

        ' The fatigue heading is printed first, then the comparison on its own line.
        _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheControlPerimeter))
        PrintLine(g, s1, ch, s2)

    End Sub

    ''' <summary>
    ''' Prints the fatigue heading for the outer perimeter and the βdyn,red line, then compares the
    ''' two outer perimeter values with the same rounding as the control perimeter check.
    ''' </summary>
    Protected Sub PrintDynLoadUA(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        Dim ch As Char

        _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheOuterPerimeter))
        PrintBetaDynRed(g, results)

        Dim value As Double = Math.Round(Math.Round(results.DynUaValue1, 2) - Math.Round(results.DynUaValue2, 2), 2)

        If value < 0.0 Then
            ch = "<"
        ElseIf value > 0.0 Then
            ch = ">"
        Else
            ch = "="
        End If

        Dim s1 As String = "</sym/b/></bot/dyn, red/>" & Dot & "V</bot/Ed,max/> / V</bot/rd,ct,a/> = " & results.DynUaValue1.ToString("0.00")
        Dim s2 As String = results.DynUaValue2.ToString("0.00") & " = </ITA/min/> { " & Format(0.5, "0.0") & "+" &
                           Format(0.45, "0.00") & Dot & "</sym/b/></bot/dyn, red/>" & Dot & "V</bot/Ed,min/> / V</bot/rd,ct,a/> ; " &
                           Format(0.9, "0.0") & " }"

        PrintLine(g, s1, ch, s2)
    End Sub

    Protected Sub PrintElementsBetween(ByRef g As Graphics, results As SOLRITO.Contracts.Calculation.IDefaultResult)
        With PageFrame
            .LineRow(g)

            ' The rail count and the column count share one row. The second value is placed at
            ' TabStop.
            .OutTextRow(g, My.Resources.InputRessource.NumberOfCombinationsPerColumn & " = " &
                        Pos.RailList.Count.ToString, False)

            .OutTextRowf(g, String.Format("</tab/{0}/>{1} = {2}", TabStop, My.Resources.InputRessource.NumberOfColumns, Pos.Common.Count))

        End With
    End Sub

    ''' <summary>
    ''' First compares VRd,sy with the larger of VEd·β and max VEd,dyn·βdyn, both rounded to one
    ''' decimal. Then compares the dynamic steel resistance with the dynamic load range.
    ''' </summary>
    Protected Sub PrintVRdSyDyn(ByRef g As Graphics, ByRef results As HDBDIN10451CalculationResult)
        Dim ch As Char = " "c
        Dim value As Double = Math.Round(results.VRdSy, 1)

        If value < Math.Round(Math.Max(results.VEdBetaFactor, results.maxVEddynBetaDynFactor), 1) Then
            ch = "<"c
        ElseIf value > Math.Round(Math.Max(results.VEdBetaFactor, results.maxVEddynBetaDynFactor), 1) Then
            ch = ">"c
        Else
            ch = "="c
        End If


        ' The literal braces in the formula are written as square brackets and swapped for braces
        ' after formatting, because String.Format treats braces as placeholders. Any bracket
        ' inside the inserted values is swapped too.
        _PageFrame.OutTextRowf(g, String.Format("V</bot/Rd,sy/> = m</sym/#215/>n</sym/#215/>A</bot/A/></sym/#215/>f</bot/yd/>/</sym/h/> = {0} {1} {2} = </ITA/max/>[ {3}</sym/#215/> </sym/b/>; max V</bot/Ed,dyn/></sym/#215/> </sym/b/></bot/dyn/> ]   (</sym/h/> = {4})",
                                                V(results.VRdSy, locAppMeasureUnit.PointloadUnit, True, ""),
                                                ch,
                                                V(Math.Max(results.VEdBetaFactor, results.maxVEddynBetaDynFactor), locAppMeasureUnit.PointloadUnit, True, ""),
                                                VEdFormat,
                                                Format(results.Nue, "0.00")).Replace("[", "{").Replace("]", "}"))


        Dim a As Double = results.VRdsydyn
        ' b is the load range in kN times the dynamic load increase factor, rounded to one
        ' decimal. For example, (100 − 40)·1.10 gives 66.0. It is always shown with the literal
        ' "kN", while a uses the selected point load unit.
        Dim b As Double = Math.Round((Pos.Loads.DynamicLoad.VEdMax(Pointload.kN) - Pos.Loads.DynamicLoad.VEdMin(Pointload.kN)) * (1 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100), 1)
        Dim round As Double = Math.Round(a, 1)

        If round < b Then
            ch = "<"c
        ElseIf round > b Then
            ch = ">"c
        Else
            ch = "="c
        End If

        _PageFrame.OutTextRowf(g, "V</bot/Rd,sy dyn/> = m</sym/#215/>n</sym/#215/>A</bot/A/></sym/#215/></sym/Ds/></bot/Rsd/>/</sym/h/> = " & V(a, locAppMeasureUnit.PointloadUnit, True, "") & " " & ch & " " & Format(b, "0.0") & " kN = V</bot/Ed,dyn/></sym/#215/> </sym/b/></bot/dyn/>")
    End Sub

#End Region


End Class
