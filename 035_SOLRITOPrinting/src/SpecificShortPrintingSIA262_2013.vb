' Prints the short SIA 262:2013 punching report by overriding the base printer's sections for
' loads, reinforcement, material, load increase, calculation results and column penetration depth.
' Each section writes labelled rows onto the passed Graphics through PrintLine or _PageFrame. All
' sections read the shared position object Pos for geometry, loads, options and results, and
' format numbers through locAppMeasureUnit. Display names and indices come from locVarNameService.
' Output varies with the inner-perimeter calc option, whether Pos.Results is an
' SIA2622013CalculationResult, and whether the slab is a single foundation or bottom plate.
' PrintLoads runs PrintOptions first and can then call PrintLoadIncrease and PrintPunchingArea,
' which fixes the order of those rows.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement
Imports Formula = ASFrame.Formula

''' <summary>
''' The attribute attaches printing metadata to this class: the two design code names it lists and
''' the HDB printing category.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "SIA 262:2013, SIA 262:2013 03", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingSIA262_2013 : Inherits SpecificPrintingSIA262_2013

    ''' <summary>
    ''' Prints the load section. With the ExactDeterminedLoad option, the moments or eccentricities
    ''' go into the unit cell of the VEd row. Any other option prints them through PrintLoadIncrease
    ''' instead. The distributed-load row and punching area are added only for a distributed load
    ''' above 0.001 kN/m².
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)

        ' Options are printed first so they appear above the load rows.
        PrintOptions(g)

        Dim val As String
        Dim unit As String

        'PiercingLoad
        Dim optSIA As SIA2622013CalcOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA2622013CalcOption)

        ' VEd is requested in the user's point-load unit and formatted with that unit's format
        ' string. The unit text is extended below in the exact-load case.
        val = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        unit = locAppMeasureUnit.PointloadUnit.Symbol

        ' optSIA is used here without a Nothing check, so this path expects the static load's calc
        ' options to contain an SIA 262:2013 option.
        If optSIA.InnerOptions = SIA2622013CalcOption.InnerPerimeterOptions.ExactDeterminedLoad Then
            With Pos.Loads.StaticLoad
                Dim varname As IVarNameWrapper
                ' IsMoment chooses between the two moments and the two eccentricities. Either way,
                ' two ", name = value" parts are appended after the unit symbol, so the unit cell
                ' of the VEd row carries three items.
                If .IsMoment Then
                    varname = locVarNameService.Items("StaticLoad.Mx")
                    unit += $", {V(varname)} = {F(.Mx(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True)}"
                    varname = locVarNameService.Items("StaticLoad.My")
                    unit += $", {V(varname)} = {F(.M_Y(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True)}"
                Else
                    varname = locVarNameService.Items("StaticLoad.eOutOfCenter")
                    unit += $", {V(varname)} = {F(.eOutOfCenter(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True)}"
                    varname = locVarNameService.Items("StaticLoad.eOutOfCenterY")
                    unit += $", {V(varname)} = {F(.eOutOfCenterY(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True)}"
                End If
            End With
        End If

        ' The row label is the piercing-load resource, and the name and index come from the
        ' "StaticLoad.VEd" entry.
        PrintLine(g, My.Resources.InputRessource.PiercingLoad,
                  locVarNameService.Items("StaticLoad.VEd").Name,
                  locVarNameService.Items("StaticLoad.VEd").Index,
                  val, unit)

        ' TryCast yields Nothing when there is no result or it is another result type, so the
        ' dynamic row is skipped in both cases.
        Dim calcSIA = TryCast(Pos.Results, SIA2622013CalculationResult)
        If calcSIA IsNot Nothing Then
            If calcSIA.IsDynamicsCalculated Then
                ' Min and max are each formatted in the point-load unit and joined with " / " into
                ' one value cell.
                val = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & " / " &
                Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                ' This row reuses the VEd name and extends its index with ",min / max,dyn" to mark
                ' the dynamic extremes.
                PrintLine(g, $"{My.Resources.InputRessource.DynLoad} (Min/Max)",
                      locVarNameService.Items("StaticLoad.VEd").Name,
                      locVarNameService.Items("StaticLoad.VEd").Index & ",min / max,dyn",
                      val, locAppMeasureUnit.PointloadUnit.Symbol)
            End If
        End If

        ' This is the complement of the check above, so PrintLoads prints the moments or
        ' eccentricities at most once. As a result, the ExactDeterminedLoad branch of
        ' PrintLoadIncrease is never reached from this method.
        If optSIA.InnerOptions <> SIA2622013CalcOption.InnerPerimeterOptions.ExactDeterminedLoad Then
            PrintLoadIncrease(g)
        End If

        ' Sigma0 is compared in kN/m² whatever the display unit is. Zero, negatives, NaN and
        ' values up to 0.001 all return here and skip both the distributed-load row and
        ' PrintPunchingArea.
        If Not Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) > 0.001 Then Return

        ' Single foundations and ground slabs label the distributed load as soil pressure.
        ' All other slab types label it as the live load q_d.
        If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Or
        Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then

            ' For foundations and ground slabs, the same Sigma0 value is printed in the user's
            ' distributed-load unit under the soil-pressure label.
            val = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
            unit = locAppMeasureUnit.DistributedloadUnit.Symbol()
            PrintLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", val, unit)
            PrintPunchingArea(g)
        Else
            val = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
            unit = locAppMeasureUnit.DistributedloadUnit.Symbol()
            ' For other slab types, the row is labelled as live load with name "q" and index "d".
            ' PrintPunchingArea follows in both branches.
            PrintLine(g, My.Resources.InputRessource.LiveLoad, "q", "d", val, unit)
            PrintPunchingArea(g)
        End If

    End Sub

    ''' <summary>
    ''' Prints the reinforcement rows in the form the user entered them: area, bar count with
    ''' diameter, bar spacing with diameter, or ratio.
    ''' </summary>
    Protected Overrides Sub PrintReinforcement(ByRef g As Graphics)

        Dim model = Pos.Options.Current

        ' Nothing is printed unless the current option is an SIA262_2013Option whose approximation
        ' level is not the check-only level.
        If model Is Nothing OrElse Not TypeOf model Is SIA262_2013Option Then Return
        If CType(Pos.Options.Current, SIA262_2013Option).ApproximationLevel = EApproximationLevel.IfDesignHasToBeCheckedOnly Then Return

        Dim val As String
        Dim val2 As String = String.Empty
        Dim unit As String
        ' The stored input index decides how RhoProvider is cast below. The index and the
        ' provider's actual type must agree, or the cast throws InvalidCastException.
        Dim selectedInput = Pos.Geometry.Slab.ReinforcementInputOptionIndex

        Select Case selectedInput

            ' Prints one row per direction with the area in the surface unit per metre, followed
            ' by the direction's ratio in percent formatted "0.00".
            Case EInputOptionsReinforcement.Area
                val = DirectCast(Pos.Geometry.Slab.RhoProvider, reinfArea).asX(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                unit = $"{locAppMeasureUnit.AsSurfaceUnit.Symbol}/m"
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00")} %)"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement,
                          locVarNameService.Items("reinfArea.asX").Name,
                          locVarNameService.Items("reinfArea.asX").Index,
                          val, $"{unit} {val2}")
                val = DirectCast(Pos.Geometry.Slab.RhoProvider, reinfArea).asY(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00")} %)"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement,
                          locVarNameService.Items("reinfArea.asY").Name,
                          locVarNameService.Items("reinfArea.asY").Index,
                          val, $"{unit} {val2}")
                val = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                unit = "%"
                ' Return ends the method, so the combined ratio row at the end is printed only in
                ' the Ratio case.
                Return
            Case EInputOptionsReinforcement.BarCountAndDiameter
                ' The value cell is the bar count, a space, a symbol tag, and the diameter in the
                ' slab linear unit.
                val = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarCountX.ToString & " </SYM/#198/>" &
                         CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                ' The unit is empty, so the unit cell starts with a space before the bracketed
                ' ratio.
                unit = String.Empty
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00")} %)"
                PrintLine(g, $"{My.Resources.InputRessource.CountXY} x {My.Resources.InputRessource.DiameterXY}", String.Empty, String.Empty,
                          val, $"{unit} {val2}")
                val = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarcountY.ToString & " </SYM/#198/>" &
                         CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00")} %)"
                PrintLine(g, $"{My.Resources.InputRessource.CountXY} x {My.Resources.InputRessource.DiameterXY}", String.Empty, String.Empty,
                          val, $"{unit} {val2}")
                val = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                unit = "%"
                Return
            Case EInputOptionsReinforcement.BarDistanceAndDiameter
                ' The value cell is a symbol tag with the diameter, then " / " and the bar
                ' spacing, both in the slab linear unit, which is also the unit symbol.
                val = "</SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) & " / " &
                         CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                unit = locAppMeasureUnit.SlabLinearUnit.Symbol
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00")} %)"
                PrintLine(g, $"{My.Resources.InputRessource.DiameterXY} / {My.Resources.InputRessource.DistanceXY}", String.Empty, String.Empty,
                          val, $"{unit} {val2}")
                val = "</SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) & " / " &
                         CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                val2 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00")} %)"
                PrintLine(g, $"{My.Resources.InputRessource.DiameterXY} / {My.Resources.InputRessource.DistanceXY}", String.Empty, String.Empty,
                          val, $"{unit} {val2}")
                val = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                unit = "%"
                Return
            ' This is the only case that falls through to the combined row. Rho and RhoY are
            ' formatted "0.00" with unit "%".
            Case EInputOptionsReinforcement.Ratio

                val = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple).Rho.ToString("0.00")
                val2 = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple).RhoY.ToString("0.00")
                unit = "%"

            ' Any other input option prints no reinforcement rows.
            Case Else
                Return

        End Select

        ' The bracketed areas are ratio × static height in mm × 10, i.e. percent/100 × d × 1000 mm
        ' per metre. For example, a ratio of 0.80 with dm = 250 mm gives 0.80 × 250 × 10 = 2000
        ' mm²/m. Direction x uses dm and y uses DmY, and both are rounded to whole numbers.
        _PageFrame.OutTextRowf(g, $"{My.Resources.InputRessource.ReinforcementRatio}</TAB/{tabDescription}/>{ locVarNameService.Items("rhoSimple.Rho").Name }</BOT/{ locVarNameService.Items("rhoSimple.Rho").Index }/> / {locVarNameService.Items("rhoSimple.RhoY").Name}</BOT/{locVarNameService.Items("rhoSimple.RhoY").Index}/></TAB/{ tabVarname }/>=</TAB/{ ar }/>{ val } { unit } / {val2} { unit } ({F(Pos.Geometry.Slab.RhoProvider.GetRohX * Pos.Geometry.Slab.dm(Linear.mm) * 10, "0")}/{F(Pos.Geometry.Slab.RhoProvider.GetRohY * Pos.Geometry.Slab.DmY(Linear.mm) * 10, "0")} mm²/m)")

    End Sub

    ''' <summary>
    ''' Prints the material rows: concrete and steel, the static heights and bar margins used for
    ''' the total-collapse option, and τcd when an SIA result exists.
    ''' </summary>
    Protected Overrides Sub PrintMaterial(ByRef g As Graphics)

        Dim val As String
        Dim unit As String

        'Concrete Steel
        val = $"{Pos.Geometry.Slab.Concrete} / {V(locVarNameService.Items($"Slab.Steel.{Pos.Geometry.Slab.Steel.ToString}"))}"
        unit = String.Empty
        PrintLine(g, My.Resources.InputRessource.ConcreteSteel, String.Empty, String.Empty, val, unit)

        'Grain size
        val = Pos.Geometry.Slab.GrainSize(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
        unit = locAppMeasureUnit.SlabLinearUnit.Symbol

        ' optionSIA may be Nothing, and result stays Nothing unless Pos.Results is an SIA 262:2013
        ' result.
        Dim optionSIA = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SIA2622013MaterialOption)
        Dim result As SIA2622013CalculationResult = Nothing

        If Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is SIA2622013CalculationResult Then result = CType(Pos.Results, SIA2622013CalculationResult)

        ' The height and margin rows need a material option. They are printed either when there is
        ' no SIA result yet or when the result reports IsAsres_necessary.
        If optionSIA IsNot Nothing And (result Is Nothing OrElse result.IsAsres_necessary) Then
            val = $"{F(optionSIA.TotalCollapseOption.DintX, locAppMeasureUnit.MainLinearUnit, True)} / {F(optionSIA.TotalCollapseOption.DintY, locAppMeasureUnit.MainLinearUnit, True)}"
            ' The formula pairs the DintX and DintY names as "x / y", matching the two values
            ' joined with " / " in val.
            Dim formula As Formula.IOperand = New Formula.Operation() With
                {
                .Operand1 = New Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.MaterialOptions.DintX").Name, .Index = locVarNameService.Items("Slab.MaterialOptions.DintX").Index},
                .Operator = " / ",
                .Operand2 = New Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.MaterialOptions.DintY").Name, .Index = locVarNameService.Items("Slab.MaterialOptions.DintY").Index}
                }
            PrintLine(g, $"{My.Resources.InputRessource.StaticHeight}", formula, val, True)

            val = $"{F(optionSIA.TotalCollapseOption.SintX, locAppMeasureUnit.MainLinearUnit, True)} / {F(optionSIA.TotalCollapseOption.SintY, locAppMeasureUnit.MainLinearUnit, True)}"
            ' Same x/y pairing as above, for the bar margin sums SintX and SintY.
            formula = New Formula.Operation() With
                {
                .Operand1 = New Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.MaterialOptions.SintX").Name, .Index = locVarNameService.Items("Slab.MaterialOptions.SintX").Index},
                .Operator = " / ",
                .Operand2 = New Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.MaterialOptions.SintY").Name, .Index = locVarNameService.Items("Slab.MaterialOptions.SintY").Index}
                }
            PrintLine(g, $"{My.Resources.InputRessource.SumOfBarMargins}", formula, val, True)

            'Ductility class
            If optionSIA.TotalCollapseOption IsNot Nothing Then
                formula = Nothing
                val = optionSIA.TotalCollapseOption.DuctilityClass
                val = $"{optionSIA.TotalCollapseOption.ReinforcementInclination}°"
            End If

        End If

        ' τcd is formatted "0.00" with the fixed text "N/mm²". It is not converted through
        ' locAppMeasureUnit, so it ignores the user's unit settings.
        If Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is SIA2622013CalculationResult Then

            val = CType(Pos.Results, SIA2622013CalculationResult).TauCd.ToString("0.00")
            unit = "N/mm²"
            PrintLine(g, My.Resources.InputRessource.TauCd, "</sym/t/>", "cd", val, unit)

        End If

    End Sub

    ''' <summary>
    ''' Prints the load-increase factor and, for ExactDeterminedLoad, the moments or eccentricities
    ''' as separate rows with empty labels. The dynamic factor is added when dynamics were
    ''' calculated.
    ''' </summary>
    Protected Overrides Sub PrintLoadIncrease(g As Graphics)

        Dim val As String

        Dim optSIA = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA2622013CalcOption)
        ' Without an SIA 262:2013 calc option the option-specific rows are skipped, but the
        ' load-increase rows below still print.
        If optSIA IsNot Nothing Then

            Select Case optSIA.InnerOptions

                ' AreaLoad adds no rows. Enum values not listed here also add none.
                Case SIA2622013CalcOption.InnerPerimeterOptions.AreaLoad

                Case SIA2622013CalcOption.InnerPerimeterOptions.ExactDeterminedLoad
                    With Pos.Loads.StaticLoad
                        ' This gives the same moment/eccentricity choice as in PrintLoads, but
                        ' each value gets its own row and the unit is carried inside the
                        ' F-formatted value.
                        If .IsMoment Then
                            val = F(.Mx(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True)
                            PrintLine(g, String.Empty, locVarNameService.Items("StaticLoad.Mx").Name, locVarNameService.Items("StaticLoad.Mx").Index, val,
                                      String.Empty)
                            val = F(.M_Y(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True)
                            PrintLine(g, String.Empty, locVarNameService.Items("StaticLoad.My").Name, locVarNameService.Items("StaticLoad.My").Index, val,
                                      String.Empty)
                        Else
                            val = F(.eOutOfCenter(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True)
                            PrintLine(g, String.Empty, locVarNameService.Items("StaticLoad.eOutOfCenter").Name, locVarNameService.Items("StaticLoad.eOutOfCenter").Index,
                                      val, String.Empty)
                            val = F(.eOutOfCenterY(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True)
                            PrintLine(g, String.Empty, locVarNameService.Items("StaticLoad.eOutOfCenterY").Name, locVarNameService.Items("StaticLoad.eOutOfCenterY").Index,
                                      val, String.Empty)
                        End If
                    End With
            End Select

        End If

        ' The factor is formatted "0.00" and printed with an empty unit cell.
        val = Pos.Loads.StaticLoad.LoadIncreasePercent.ToString("0.00")
        PrintLine(g, My.Resources.InputRessource.LoadIncInfluencingFactor, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, val,
                  String.Empty)

        ' The dynamic factor appears only for an SIA result with IsDynamicsCalculated set,
        ' mirroring the dynamic load row in PrintLoads.
        Dim calcSIA = TryCast(Pos.Results, SIA2622013CalculationResult)
        If calcSIA IsNot Nothing Then
            If calcSIA.IsDynamicsCalculated Then
                val = Pos.Loads.DynamicLoad.dynLoadIncreasePercent.ToString("0.00")
                PrintLine(g, My.Resources.InputRessource.LoadIncInfluencingFactor, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, val,
                          String.Empty)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Prints the calculation section. It covers the inner punching load and geometry, slab
    ''' rotations with foundation notes, resistance without shear reinforcement, and, when
    ''' AsNecessary is set, the reinforced resistances, steel stress and the outer-perimeter check.
    ''' </summary>
    Protected Overrides Sub PrintCalculation(g As Graphics, result As SIA2622013CalculationResult)

        Dim val As String

        'Punching load
        val = result.Vd_Minus_deltaVd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        ' The name is built inline from the VEd name and index minus a symbol-tagged V with the
        ' same index. The index argument is therefore empty.
        PrintLine(g, $"{My.Resources.InputRessource.PiercingLoad} {My.Resources.InputRessource.Inside}", String.Format($"{locVarNameService.Items("StaticLoad.VEd").Name}</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}/>-</SYM/D/>V</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}/>"), String.Empty, val, locAppMeasureUnit.PointloadUnit.Symbol)

        'static height
        PrintLine(g, My.Resources.InputRessource.EffectiveStaticHeight, locVarNameService.Items("Slab.dm").Name, "v", result.Dv.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)), locAppMeasureUnit.MainLinearUnit.Symbol)

        ' The inner perimeter length is printed under a combined "u k_e" name with an empty index.
        val = F(result.InnerPerimeter.PerimeterLength, locAppMeasureUnit.MainLinearUnit, True)
        PrintLine(g, $"{My.Resources.InputRessource.LengthOfPerimeter} {My.Resources.InputRessource.Inside}", $"{V("u", "")} {V("k", "e")}", String.Empty, val, String.Empty)

        If result.AsNecessary Then
            ' The value cell shows the required product UReq × ke_req against the provided product
            ' UAvailable × ke_prov. For example, 2.0 × 0.9 and 2.4 × 0.9 print as 1.8 / 2.16 in
            ' the main linear unit. A tab stop at 55 is embedded in the label for the variable
            ' names.
            val = F(result.OuterPerimeter.PerimeterLength, locAppMeasureUnit.MainLinearUnit, True)
            PrintLine(g, $"{My.Resources.InputRessource.LengthOfPerimeter} {My.Resources.InputRessource.Outside}{String.Format($"</TAB/{55}/>{V("u", "out, req")} {V("k", "e, out")} / {V("u", "out, prov")} {V("k", "e, out")}")}", String.Empty, String.Empty, $"{F(result.OuterPerimeter.UReq * result.OuterPerimeter.ke_req, locAppMeasureUnit.MainLinearUnit, True)} / {F(result.OuterPerimeter.UAvailable * result.OuterPerimeter.ke_prov, locAppMeasureUnit.MainLinearUnit, True)}", String.Empty)
        End If

        'rotation
        val = $"{F(result.RsX, locAppMeasureUnit.MainLinearUnit, True)} / {F(result.RsY, locAppMeasureUnit.MainLinearUnit, True)}"
        val = F(result.Bs, locAppMeasureUnit.MainLinearUnit, True)

        ' Both rotations use four decimals and the literal unit "rad".
        val = F(result.Psi_x, "0.0000")
        Dim val1 As String = F(result.Psi_y, "0.0000")
        ' The label names the load level used for ψ: V_d when shear reinforcement is required,
        ' otherwise V_Rd,c.
        _PageFrame.OutTextRowf(g, $"{ My.Resources.InputRessource.SlabRotation } {IIf(result.IsReinforcementRequired, "ψ (V</BOT/d/>)", "ψ (V</BOT/Rd,c/>)")}</TAB/{tabDescription}/>{ "ψ" }</BOT/{ "x" }/> / {"ψ"}</BOT/{"y"}/></TAB/{tabVarname}/>=</TAB/{ar}/>{ val } {"rad"} / {val1} {"rad"}")

        ' This note only applies to single foundations and ground slabs, when the larger of
        ' the two rotations is at most 0.008 rad.
        If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate) AndAlso Math.Max(result.Psi_x, result.Psi_y) <= 0.008 Then

            _PageFrame.OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.TheSlabRotationAtFailureX1IsSmallerThanX00, 0.008, "ψ"), "</ITA/{0}/>")

        End If

        ' Both notes can appear together. For example, ψx = 0.006 and ψy = 0.007 give a maximum of
        ' 0.007. That is ≤ 0.008 for the first note and < 0.02 for this one, which also needs no
        ' required reinforcement.
        If (Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate) AndAlso
            Math.Max(result.Psi_x, result.Psi_y) < 0.02 And
            Not result.IsReinforcementRequired Then

            _PageFrame.OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.TheSlabRotationAtFailureIsSmallerThanX0000, 0.02), "</ITA/{0}/>")

        End If

        'VRdc
        val = F(result.VRdc(0), locAppMeasureUnit.PointloadUnit, True)
        ' This row uses element 0 of VRdc. The unit cell holds the product expression as text
        ' rather than a unit.
        PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, V("V", "Rd,c"), String.Empty, val, $"(k</BOT/r/>{" "}</SYM/t/></BOT/cd/>{" "}d</BOT/v/>{" "}u{" "}k</BOT/e/>)")

        ' Without AsNecessary the section ends after the VRdc row, so no reinforced or
        ' outer-perimeter rows are printed.
        If result.AsNecessary Then

            'VRdc_max
            val = F(result.VRdc(1), locAppMeasureUnit.PointloadUnit, True)
            ' Element 1 of VRdc is shown with the formula text that the result supplies.
            PrintLine(g, My.Resources.InputRessource.MaxPunchingResistanceWithPunchingShearReinforcement, V("V", "Rd,c,max"), String.Empty, val, $" ({result.VRdc_max_Formula})")

            ' This is an exact string comparison, so a design code such as "SIA 262:2013 03" skips
            ' the note and the concrete-contribution row.
            If Pos.Common.DesignCode = "SIA 262:2013" Then

                If result.IsVdsLEVdDiv2 Then
                    _PageFrame.OutTextRowf(g, String.Format(My.Resources.InputRessource.X0IsSmallerThanX1AccordingToEq66SIA2622013, "V</BOT/d,s/>", "V</BOT/d/>/2"))
                End If

                'VRdc
                val = F(result.VRdc_Vd, locAppMeasureUnit.PointloadUnit, True)
                PrintLine(g, My.Resources.InputRessource.ContributionOfTheConcrete, V("V", "Rd,c") & $"({"V</BOT/d/>"})", String.Empty, val, String.Empty)

            End If

            'Vds
            val = F(result.Vds, locAppMeasureUnit.PointloadUnit, True)
            ' For minimum reinforcement, the label embeds the expression used for V_d,s, and the
            ' unit cell shows the minimum-value marker.
            If result.IsMinimumReinforcement Then

                PrintLine(g, $"{My.Resources.InputRessource.ResistanceOfPunchingShearReinforcementElements}{$"   {V("V", "d,s")}= ({V("V", "d")}−</SYM/D/>{V("V", "d")}) / 2"}", String.Empty, String.Empty, val, $"({My.Resources.InputRessource.MinimumValue})")

            Else

                PrintLine(g, My.Resources.InputRessource.ResistanceOfPunchingShearReinforcementElements, V("V", "d,s"), String.Empty, val, String.Empty)

            End If

            'SigmaSd
            val = F(result.SigmaSd, Distributedload.N_mm2, True)
            Dim info As String = String.Empty
            ' The dynamic-decisive note takes priority. The only-steel note appears only when
            ' dynamics are not decisive, so at most one note is shown.
            If result.IsDynamicDecisive Then
                info = $" ({My.Resources.InputRessource.DynamicDecisive})"
            ElseIf result.IsOnlySteelContributing Then
                info = $" ({My.Resources.InputRessource.OnlySteelContributing})"
            End If
            ' The steel-stress row is also limited to the exact "SIA 262:2013" code. The bar
            ' diameter dA is rounded to whole millimetres in the label.
            If Pos.Common.DesignCode = "SIA 262:2013" Then
                ' With minimum reinforcement the name reads σsd = fsd. Otherwise it reads σsd
                ' alone.
                If result.IsMinimumReinforcement Then
                    PrintLine(g, $"{My.Resources.InputRessource.SteelStress},  </SYM/#198/></BOT/sw/> = {result.dA:0} mm", $"{V(S("s"), "sd")} = {V("f", "sd")}", String.Empty, val, info)
                Else
                    PrintLine(g, $"{My.Resources.InputRessource.SteelStress},  </SYM/#198/></BOT/sw/> = {result.dA:0} mm", V(S("s"), "sd"), String.Empty, val, info)
                End If
            End If

            ' IsUaRequired decides between the outer-perimeter rows and the note saying no outer
            ' proof is needed.
            If result.IsUaRequired Then

                If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Or Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate Then
                    val = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Convert(result.deltaVEdSlab_a, Pointload.kN, locAppMeasureUnit.PointloadUnit).ToString(MeasureUnitFormat(locAppMeasureUnit.PointloadUnit))
                    val = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Convert(result.deltaVEdSigma0_qD_a, Pointload.kN, locAppMeasureUnit.PointloadUnit).ToString(MeasureUnitFormat(locAppMeasureUnit.PointloadUnit))

                    ' The outer punching load uses the same name pattern as the inner one, with ",
                    ' out" added to the ΔV index.
                    val = result.Vd_Minus_deltaVd_a.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                    PrintLine(g, $"{My.Resources.InputRessource.PiercingLoad} {My.Resources.InputRessource.Outside}", $"{String.Format($"{locVarNameService.Items("StaticLoad.VEd").Name}</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}/>-</SYM/D/>V</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}, out/>")}", String.Empty, val, locAppMeasureUnit.PointloadUnit.Symbol)

                Else
                    ' Other slab types print the outer rows only when Sigma0 exceeds 0.001 kN/m²,
                    ' the same threshold PrintLoads uses. Without a distributed load, only the
                    ' outer static height and resistance follow.
                    If Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) > 0.001 Then

                        ' The deduction is held in kN and converted to the user's point-load unit
                        ' before formatting.
                        val = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Convert(result.deltaVEdSigma0_qD_a, Pointload.kN, locAppMeasureUnit.PointloadUnit).ToString(MeasureUnitFormat(locAppMeasureUnit.PointloadUnit))
                        PrintLine(g, $"{My.Resources.InputRessource.DeductionSoilPressure} {My.Resources.InputRessource.Outside}", $"</SYM/D/>V", $"d, out", val, locAppMeasureUnit.PointloadUnit.Symbol)

                        val = result.Vd_Minus_deltaVd_a.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                        PrintLine(g, $"{My.Resources.InputRessource.PiercingLoad} {My.Resources.InputRessource.Outside}", $"{String.Format($"{locVarNameService.Items("StaticLoad.VEd").Name}</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}/>-</SYM/D/>V</BOT/{locVarNameService.Items("StaticLoad.VEd").Index}, out/>")}", String.Empty, val, locAppMeasureUnit.PointloadUnit.Symbol)

                    End If

                End If

                val = F(result.OuterPerimeter.DvOut, locAppMeasureUnit.MainLinearUnit, True)
                ' The outer average static height reuses the dm name with the index "v, out".
                PrintLine(g, My.Resources.InputRessource.AverageStaticHeightAtTheOuterPerimeter, New Formula.VarnameOperand With {.Name = locVarNameService.Items("Slab.dm").Name, .Index = "v, out"}, val, True)


                'VRd,c,out
                val = F(result.VRdc(3), locAppMeasureUnit.PointloadUnit, True)
                ' Element 3 of VRdc is printed as the resistance at the outer perimeter.
                PrintLine(g, My.Resources.InputRessource.ResistanceAtPerimeterOutside, V("V", "Rd,c,out"), String.Empty, val, String.Empty)

            Else

                ' When no outer check is required, an OutTextRow(False) call comes before the
                ' italic note.
                _PageFrame.OutTextRow(False)
                _PageFrame.OutTextMultiRowf(g, My.Resources.InputRessource.NoProofOutsideRequired, "</ITA/{0}/>")

            End If

        End If

    End Sub

    ''' <summary>
    ''' The base section is printed only for a penetration depth above 0.001 in the main linear
    ''' unit. The cut-off therefore depends on that unit, e.g. 0.001 m or 0.001 mm.
    ''' </summary>
    Protected Overrides Sub PrintColumnPenetrationDepth(ByRef g As Graphics)

        If Pos.Geometry.Column.PenetrationDepth(locAppMeasureUnit.MainLinearUnit) > 0.001 Then
            MyBase.PrintColumnPenetrationDepth(g)
        End If

    End Sub

End Class
