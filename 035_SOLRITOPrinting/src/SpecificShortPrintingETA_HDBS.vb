' Prints the input block of a short HDB-S printout and inherits everything else from
' SpecificShortPrintingEC2_HDBS. PrintInput writes a geometry-and-material group, then an effects
' group, through _PageFrame rows and PrintValueLine calls. Each PrintValueLine call receives the
' right-side value first and the left-side value second. Input values come from Pos. Calculated
' values come from Pos.Results cast to EC2CalculationResultHDBS, read only when results exist.
' Symbols and indices are looked up by key in _varNameService, and getZFormula supplies the
' lever-arm label suffix.
Imports ASFrame.Printing.Table
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Results
Imports SellaVia.Measurement
Imports SOLRITO.Printing.My.Resources

''' <summary>
''' The attribute's arguments are passed unchanged to HdbSpecificPrinting. The class body reads none
''' of them.
''' </summary>
<HdbSpecificPrinting(0, "101", "ETA", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingETA_HDBS
       Inherits SpecificShortPrintingEC2_HDBS

       ''' <summary>
       ''' This is a parameterless constructor with an empty body. Printing state such as Pos and
       ''' _PageFrame comes from the base class.
       ''' </summary>
       Sub New()

       End Sub

       ''' <summary>
       ''' Rows go out in a fixed order: an optional side header, geometry and material, a blank
       ''' row, effects, and a closing blank row. Inside the Try, each row is written before the
       ''' next value is read.
       ''' </summary>
       Public Overrides Sub PrintInput(g As Graphics, Page As Integer)

           ' InputAswReq input prints the required reinforcement and area length. InputVd input
           ' prints VEd and area length. Any other type prints VEd followed by slab-type-specific
           ' loads.
           Dim ShearForce As Boolean = Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq
           ' Both flags test the same enum, so at most one is True. ShearForce is tested first
           ' when choosing the effects rows.
           Dim AreaLoad As Boolean = Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd

           Try
               With _PageFrame
                   ' The Left/Right column header appears only for a two-sided support. Later rows
                   ' still pass a left value, and some of them force it to 0 or blank when
                   ' _t2Support is False.
                   If _t2Support Then .OutTextRowf(g, $"</TAB/{tabEquals}/>   {B(InputRessource.LeftSide)}</TAB/{tabValue2}/>{B(InputRessource.RightSide)}")
                   .OutTextRowf(g, B(InputRessource.GeometryAndMaterial))
                   ' Geometry applies to both sides, so the same value is passed as right and
                   ' left. Lengths print with at most one decimal.
                   PrintValueLine(g, InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index, Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   PrintValueLine(g, InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index, Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   PrintValueLine(g, InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index, Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   ' Concrete cover prints with up to two decimals, unlike the other lengths.
                   PrintValueLine(g, InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index, Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.##")
                   ' The empty label continues the concrete-cover heading, so the Cu value sits on
                   ' its own row under it.
                   PrintValueLine(g, "", _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index, Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.##")
                   PrintValueLine(g, InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index, Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   If Pos.Results IsNot Nothing Then
                       ' With results present, the lever arm is the calculated z per side instead
                       ' of the input Z. IIf evaluates both branches, so result.Left.z is read
                       ' even when _t2Support is False. The left column then prints 0. CDbl
                       ' converts IIf's Object return back to Double.
                       Dim result As EC2CalculationResultHDBS = CType(Pos.Results, EC2CalculationResultHDBS)
                       PrintValueLine(g, $"{InputRessource.InnerLeverArm} {getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index, result.Right.z, CDbl(IIf(_t2Support, result.Left.z, 0)), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   Else
                       ' Without results, the input Z is shown for both sides.
                       PrintValueLine(g, $"{InputRessource.InnerLeverArm} {getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index, Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   End If

                   ' The concrete grade is paired with the literal B500 for the right column. The
                   ' left column holds the same text for two supports and an empty string
                   ' otherwise.
                   .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ConcreteAndReinforcementSteel}</TAB/{tabEquals}/>{$"{Pos.MaterialS.Concrete} / {"B500"}"}</TAB/{tabValue2}/>{IIf(_t2Support, $"{Pos.MaterialS.Concrete} / {"B500"}", "")} ")
                   ' RhoL is printed unconverted with a "%" unit and up to two decimals, and it is
                   ' the same for both sides.
                   PrintValueLine(g, InputRessource.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name, _varNameService.Items("HDBS.Material.RhoL").Index, Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%",,, "0.##")

                   ' OutTextRow(False) adds a blank separator row before the effects group.
                   .OutTextRow(False)

                   .OutTextRowf(g, B(InputRessource.Effects))
                   If ShearForce Then
                       ' Required reinforcement is shown in the application's AsSurfaceUnit with
                       ' "/m²" appended to its symbol.
                       PrintValueLine(g, InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index, Pos.LoadsS.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), Pos.LoadsS.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), $"{locAppMeasureUnit.AsSurfaceUnit.Symbol}/m²",,, "0.#")
                       PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   ElseIf AreaLoad Then
                       ' VEd is always converted to kN/m, independent of the application's unit
                       ' settings.
                       PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol,,, "0.#")
                       PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol,,, "0.#")
                   Else
                       PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol,,, "0.#")

                       ' Cast-in-situ slabs show area and line loads. Every other slab type shows the
                       ' same DistributedGdQd value as soil pressure.
                       If Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Then
                           ' Both the Gd and Qd symbol pairs are passed, but the printed value is
                           ' the single combined DistributedGdQd per side.
                           PrintValueLine(g, InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index, Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, _varNameService.Items("HDBS.Loads.DistributedQd").Name, _varNameService.Items("HDBS.Loads.DistributedQd").Index, "0.#")
                           ' Line-load rows appear if the right side uses the LineLoad option with
                           ' |LineGdQd| above 0.001 kN/m, or the left side does and the support is
                           ' two-sided. VB's And/Or do not short-circuit, so every operand is
                           ' evaluated.
                           If (Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001) Or (_t2Support And Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001) Then
                               Dim GdQdLeft As Double = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                               Dim GdQdRight As Double = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                               Dim LineALeft As Double = Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                               Dim LineARight As Double = Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                               ' Each side's line values are zeroed unless that side itself
                               ' qualifies. For example, with right LineLoad at 12 kN/m and left
                               ' not LineLoad, the row prints 12 on the right and 0 on the left.
                               ' Spacing is zeroed together with the load.
                               If Not Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) Or (Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
                                   GdQdRight = 0
                                   LineARight = 0
                               End If
                               If Not Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) Or (Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
                                   GdQdLeft = 0
                                   LineALeft = 0
                               End If
                               PrintValueLine(g, InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index, GdQdRight, GdQdLeft, Lineload.kN_m.Symbol, _varNameService.Items("HDBS.Loads.LineQd").Name, _varNameService.Items("HDBS.Loads.LineQd").Index, "0.#")
                               ' LineA's symbol is passed as both name pairs, matching the
                               ' two-pair call pattern of the load row above.
                               PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, LineARight, LineALeft, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, "0.#")
                           End If
                           ' The design shear values come only from calculation results. Without
                           ' results these two rows are omitted.
                           If Pos.Results IsNot Nothing Then
                               Dim Result As EC2CalculationResultHDBS = CType(Pos.Results, EC2CalculationResultHDBS)
                               If Not Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                                   ' VEd,c's unit label is the point-load unit per the beff
                                   ' symbol. VEd,max below uses the plain point-load unit.
                                   PrintValueLine(g, InputRessource.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", Result.Right.VEdc, Result.Left.VEdc, $"{locAppMeasureUnit.PointloadUnit.Symbol}/{V(_varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index)}",,, "0.#")
                                   PrintValueLine(g, InputRessource.ShearForceDesignAtCutout, "V", "Ed,max", Result.Right.VEdmax, Result.Left.VEdmax, locAppMeasureUnit.PointloadUnit.Symbol,,, "0.#")
                               End If
                           End If
                       Else
                           ' Every slab type other than cast-in-situ prints DistributedGdQd under
                           ' the StaticLoad.Sigma0 symbol. No line-load or design-shear rows
                           ' follow on this path.
                           PrintValueLine(g, InputRessource.SoilPressure, _varNameService.Items("StaticLoad.Sigma0").Name, _varNameService.Items("StaticLoad.Sigma0").Index, Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol,,, "0.#")
                       End If
                   End If

                   ' A blank row closes the input section before the base class prints anything
                   ' after it.
                   .OutTextRow(False)

               End With
           Catch ex As Exception
               ' Any failure while printing stops the section at that point. Rows already printed
               ' stay, followed by the exception message and a blank row.
               _PageFrame.OutTextRow(g, ex.Message)
               ' The exception is swallowed after the message row, so PrintInput never rethrows
               ' and the caller continues with later sections.
               _PageFrame.OutTextRow(False)
           End Try

       End Sub
       ''' <summary>
       ''' The lever-arm label gets the "= 0.9 d" suffix only for the blanket lever arm (DMinus10).
       ''' Otherwise the label has no formula. The interpolated 0.9 uses the current
       ''' culture, so it may print as "0,9".
       ''' </summary>
       Private Function getZFormula() As String
           If Pos.GeometryS.Slab.InputOptions = ESlabInputOption.DMinus10 Then Return $" = {0.9} {V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)}" Else Return String.Empty
	End Function


End Class
