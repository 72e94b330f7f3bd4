' Prints the punching-shear report sections for one design position: the input loads, the check at
' the inner control perimeter, the check at the outer perimeter and the combined
' concrete-plus-reinforcement resistance. Each check prints the static case first. When the static
' load is flagged for DIN 4149, it then repeats the check with the results from GetSeismicResults
' and appends the ",E" suffix to every seismic symbol. The slab type picks the formula text:
' ground slabs and single foundations add a soil-pressure term or divide by (1 − A_crit/A), while
' other slabs print the plain resistance. Every comparison row puts a resistance beside a β-scaled
' load through GetCompareChar. The static inner routine sets UIndex, and the seismic inner block
' reads it afterwards.
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports HdbZ.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement

''' <summary>
''' SpecificPrintingETAD_HDBZ
''' inherited from <see cref="SpecificPrintingETA_HDBZ"></see>
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAD", True, EPrintingCategory.HDB_Z)> _
Public Class SpecificPrintingETAD_HDBZ
	Inherits SpecificPrintingETA_HDBZ

	''' <summary>
	''' Suffix appended to variable indices and labels to mark earthquake values; for example, an
	''' index "crit" prints as "crit,E", and the label a_crit becomes a_crit,E.
	''' </summary>
	Private _seismicAddon As String = ",E"

#Region "Printing Methods"
	''' <summary>
	''' <seealso cref="SpecificPrintingETA_HDBZ.PrintLoads" />
	''' </summary>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see></remarks>
	Protected Overrides Sub PrintLoads(ByRef g As Graphics)
		' Prints the soil pressure σ0 as entered on the static load, converted to the
		' distributed-load unit and formatted with that unit's format string.
		Dim printSigma0_Eta = Sub(ByRef graphic As Graphics)
				Dim sigmaValue As String = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
				Dim sigmaUnit As String = locAppMeasureUnit.DistributedloadUnit.Symbol
				PrintLine(graphic, InputRessource.SoilPressure, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, sigmaValue, sigmaUnit)
			End Sub

		' Prints the soil pressure derived from the results (VEd_DIV_AF) instead of the entered
		' value; nothing is printed when no results exist or the static results are not
		' IETAResults. Only the single-foundation branch with automatic σ0 calls it.
		Dim printSigma0StaticEta = Sub(ByRef graphic As Graphics)
			If Pos.Results IsNot Nothing AndAlso TypeOf GetStaticResults() Is IETAResults Then
				Dim sigmaValue As String = GetStaticResults().VEd_DIV_AF.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
				Dim sigmaUnit As String = locAppMeasureUnit.DistributedloadUnit.Symbol
				' Format index 4 puts Dot between the two slab lengths, so the label reads "soil
				' pressure (VEd/(LX·LY))", with each symbol rendered by V from its registered name
				' and index.
				Dim r As String = String.Format("{0} ({1}/({2}{4}{3}))", InputRessource.SoilPressure, V(locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index), V(locVarNameService.Items("Slab.LX").Name, locVarNameService.Items("Slab.LX").Index), V(locVarNameService.Items("Slab.LY").Name, locVarNameService.Items("Slab.LY").Index), Dot)
				PrintLine(graphic, r, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, sigmaValue, sigmaUnit)
			End If
		End Sub

		' Static punching load VEd in the point-load unit; value and unit are reused and
		' overwritten by the rows that follow.
		Dim value As String = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
		Dim unit As String = locAppMeasureUnit.PointloadUnit.Symbol
		PrintLine(g, InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, value, unit)

		''Dynamische Lasten
		Dim statRes As IETAResults = GetStaticResults()
		' The dynamic row appears only when static results exist and report dynamics as
		' calculated; it shows minimum and maximum as one "min / max" value under the VEd symbol,
		' with ",dyn" appended to its index.
		If statRes IsNot Nothing AndAlso statRes.IsDynamicsCalculated Then
			value = $"{Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))} / {Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))}"
			PrintLine(g, $"{InputRessource.DynLoad} (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name, $"{locVarNameService.Items("StaticLoad.VEd").Index},dyn", value, unit)
		End If

		''Printing Load Increase Factor
		value = (1.0 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100.0).ToString("0.00")
		unit = String.Empty

		PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, value,
				  unit)

		''Printing Load Increase Factor
		If Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 1.0 / 1000.0 Then
			' Reached only when the maximum dynamic load, read in the Pointload.N unit, exceeds
			' 0.001; the dynamic factor is formed like the static one, so 20 % gives "1.20".
			value = (1.0 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100.0).ToString("0.00")
			unit = String.Empty

			PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index,
					  value, unit)
		End If

		' Soil pressure and punching area are printed only for ground slabs and single foundations; other
		' slab types skip both.
		If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then
			' Ground slabs always show the entered σ0, followed by the punching area.
			printSigma0_Eta(g)

			PrintPunchingArea(g)
		ElseIf Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
			' Single foundations show the result-derived soil pressure when σ0 is automatic and
			' the entered value otherwise; the punching area follows in both cases.
			If Pos.Loads.StaticLoad.IsSigma0Auto Then
				printSigma0StaticEta(g)
			Else
				printSigma0_Eta(g)
			End If

			PrintPunchingArea(g)
		End If

		If Pos.Loads.StaticLoad.IsLoadDin4149 Then
			' Seismic section header; the rows below use PunchingShearforceEarthquake and
			' Sigma0Earthquake instead of the static inputs.
			PageFrame.OutTextRow(g, InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)

			GetSeismicResults()

			value = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
			unit = locAppMeasureUnit.PointloadUnit.Symbol
			' The seismic load reuses the VEd symbol; only the appended ",E" suffix sets it apart
			' from the static row.
			PrintLine(g, $"{InputRessource.PiercingLoad} {InputRessource.Seismic}", locVarNameService.Items("StaticLoad.VEd").Name,
					  $"{locVarNameService.Items("StaticLoad.VEd").Index}{_seismicAddon}", value, unit)

			' And binds tighter than Or. Ground slabs therefore always print the seismic soil
			' pressure, while single foundations print it only when sigma0 is entered by hand.
			If Pos.Geometry.Slab.SlabType.Equals(SlabTyp.BottomPlate) Or Pos.Geometry.Slab.SlabType.Equals(SlabTyp.SingleFoundation) And Not Pos.Loads.StaticLoad.IsSigma0Auto Then
				' Seismic soil pressure from Sigma0Earthquake, printed under σ0's symbol with ",E"
				' appended to its index.
				Dim sigma0Seismic As String = Pos.Loads.StaticLoad.Sigma0Earthquake(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
				Dim bU As String = locAppMeasureUnit.DistributedloadUnit.Symbol
				PrintLine(g, $"{InputRessource.SoilPressure} {InputRessource.Seismic}", locVarNameService.Items("StaticLoad.Sigma0").Name,
						  $"{locVarNameService.Items("StaticLoad.Sigma0").Index}{_seismicAddon}", sigma0Seismic, bU)
			End If
		End If
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="results">The results.</param>
	''' <returns></returns>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see></remarks>
	Protected Overrides Function printInnerPerimeterCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
		' The static check prints its block first, and its result decides whether the seismic
		' block follows. It also sets UIndex, which the seismic perimeter rows below read.
		Dim errorState As Boolean = printInnerPerimeterCalculationStatic(g, results)
		' Without seismic results, a False from the static part ends the method here with False;
		' ETAD reports call PrintFailureReinforcement before returning.
		If errorState = False AndAlso GetSeismicResults() Is Nothing Then
			If Pos.Common.DesignCode = "ETAD" Then
				PrintFailureReinforcement(g)
			End If
			Return False
		End If
		' Blank row separating the static block from what follows; it is written even when no
		' seismic block follows, such as a static True without DIN 4149.
		PageFrame.OutTextRow()
		With PageFrame
			If Pos.Loads.StaticLoad.IsLoadDin4149 Then
				Dim seisResults As IETAResults = GetSeismicResults()
				Dim compareChar As Char = " "c
				Dim r As String = String.Empty
				Dim pointLoad As String = String.Empty
				' Seismic action = earthquake punching force in the point-load unit times the
				' seismic β; for example, 400 with β 1.15 gives 460. Ground slabs and single
				' foundations compare against this value instead of VEd_x_BetaFactor.
				Dim VEd_Seismic = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * seisResults.BetaFactor


				.OutTextRowf(g, U(InputRessource.AtTheControlPerimeterSeismic))

				' Above 0.1 in the results' stored unit, the rows show the distance a_crit, the
				' area A_crit and the perimeter length at a_crit; otherwise only the perimeter u1
				' is printed.
				If seisResults.InnerPerimeter.ls_ACrit > 0.1 Then
					Dim iterated As String = String.Empty
					' Only ground slabs annotate a_crit: iterative soil pressure appends the
					' Iterative text; otherwise the interpolated literal {1:0.0} renders " (1.0
					' d)".
					If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then
						If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
							iterated = $" ({InputRessource.Iterative})"
						Else
							iterated = $" ({1:0.0} d)"
						End If
					End If
					PrintLine(g, $"{InputRessource.DistanceToTheControlPerimeter} a</bot/crit/>{_seismicAddon}", String.Empty, V(seisResults.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit) & iterated, True)

					PrintLine(g, $"{InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>{_seismicAddon}", String.Empty,
							  V(seisResults.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
					' The label is u with the UIndex set by the static routine, followed by the
					' formatted a_crit in parentheses and ",E"; UIndex is empty for ground slabs
					' and single foundations and "1" otherwise.
					PrintLine(g, $"{V("u", UIndex)} ({V(seisResults.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit)}){_seismicAddon}",
							  String.Empty, V(seisResults.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit), True)
				Else
					' The index joins UIndex and the suffix: UIndex "1" gives "1,E", and an empty
					' UIndex gives ",E".
					PrintLine(g, V("u", UIndex & _seismicAddon), String.Empty, V(seisResults.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit), True)
				End If


				' VRd,max rows appear only when the seismic results require shear reinforcement.
				If seisResults.IsReinforcementRequired Then
					' Default comparison against seisResults.VEd_x_BetaFactor; ground slabs and
					' single foundations replace it below with the VEd_Seismic comparison.
					compareChar = GetCompareChar(seisResults.InnerPerimeter.VRdmax, seisResults.VEd_x_BetaFactor)

					' This prefactor appears only in the formula text; the resistance value shown
					' comes from seisResults. It starts at 1.96 and drops to 1.5 for ground slabs
					' and single foundations.
					Dim prefactor As Double = 1.96
					If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate OrElse Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then prefactor = 1.5
					' This block runs only with IsLoadDin4149 true, so the cap always applies
					' here: both 1.96 and 1.5 become 1.4, printed as "1.4".
					If Pos.Loads.StaticLoad.IsLoadDin4149 Then prefactor = System.Math.Min(prefactor, 1.4)

					Select Case Pos.Geometry.Slab.SlabType
						Case SlabTyp.BottomPlate
							If Pos.Common.DesignCode = "ETAD" Then
								' Ground slabs in the ETAD report always show the fixed 0.12
								' prefactor for VRd,max,E.
								PrintLine(g, String.Format(InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max,E/>", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
							End If

							' Compares against the β-scaled earthquake load computed above, not
							' the results' own VEd_x_BetaFactor.
							compareChar = GetCompareChar(seisResults.InnerPerimeter.VRdmax, VEd_Seismic)
							' Iterative soil pressure writes β·A_crit·σ0 in the text; the
							' non-iterative text inserts a 0.5 factor before A_crit. Both end with
							' the VRdmax from seisResults.
							If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
								r = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(prefactor, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							Else
								r = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(prefactor, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							End If


						Case SlabTyp.SingleFoundation
							' For single foundations, the 0.12 prefactor line appears only when the
							' shear slenderness exceeds 2.
							If Pos.Common.DesignCode = "ETAD" And seisResults.ShearSlenderness > 2 Then
								PrintLine(g, String.Format(InputRessource.PrefactorForX0ToETA120454X1, $"V</bot/Rd,max/>{_seismicAddon}", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
							End If

							compareChar = GetCompareChar(seisResults.InnerPerimeter.VRdmax, VEd_Seismic)
							' Automatic σ0 writes VRd,c divided by (1 − A_crit/A) instead of
							' adding the soil-pressure term, matching the static single-foundation
							' text.
							If Pos.Loads.StaticLoad.IsSigma0Auto Then
								r = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(prefactor, "0.0")}{Dot}({V("V", "Rd,c")}/ (1 − A</BOT/crit/>/A)) = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							Else
								r = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(prefactor, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							End If

						Case Else
							' When the two C_Rd,c values differ by more than 0.0001, the text
							' shows V_Rd,c,ETA rescaled as VRdc / CRdc · CRdc_VRdMax (for example,
							' 500 / 0.12 · 0.14 = 583.3); otherwise it shows plain VRd,c. Format
							' "0.0#" shows 1.4 as "1.4".
							If Pos.Common.DesignCode = "ETAD" AndAlso System.Math.Abs(seisResults.InnerPerimeter.CRdc - seisResults.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
								r = $"V</bot/Rd,max,E/> = {Format(prefactor, "0.0#")}{Dot}{V("V", "Rd,c,ETA")} = {Format(prefactor, "0.0#")}{Dot}{V(seisResults.InnerPerimeter.VRdc / seisResults.InnerPerimeter.CRdc * seisResults.InnerPerimeter.CRdc_VRdMax, locAppMeasureUnit.PointloadUnit)} = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							Else
								r = $"V</bot/Rd,max,E/> = {Format(prefactor, "0.0#")}{Dot}{V("V", "Rd,c")} = {V(seisResults.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
							End If
					End Select

					' Right-hand side of the comparison row: the β-scaled seismic load written as
					' V_Ed,E·β.
					pointLoad = $"{V(VEd_Seismic, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed,E")}{Dot}{S("b")}"

					' And evaluates every part; the notice needs design code "ETA", VRdmax_u0
					' below β times the earthquake load, and VRdcs_total at least
					' VEd_x_BetaFactor. It quotes VRdmax_u0 with the point-load unit.
					If (Pos.Common.DesignCode = "ETA" AndAlso
									  seisResults.VRdmax_u0 < seisResults.BetaFactor * Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit)) And
									  seisResults.VRdcs_total >= seisResults.VEd_x_BetaFactor Then
						.OutTextRow()
						.OutTextMultiRowf(g, String.Format(InputRessource.ThePunchingShearResistanceWithoutShearRein, seisResults.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)), locAppMeasureUnit.PointloadUnit.Symbol))
						.OutTextRow()
					End If

					' Prints the resistance formula, the compare character and the load text side
					' by side on one row.
					PrintLine(g, r, compareChar, pointLoad)
				End If

				' Any seismic error turns the whole check into a failure, even when the static
				' part passed.
				If seisResults.ErrorID <> 0 Then
					errorState = False
				End If
			End If

			' Failure block: the notice framed by line rows, then the errors of the static results
			' passed in, then False.
			If Not errorState Then
				.OutTextRow()
				.LineRow(g)
				.OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
				.LineRow(g)

				PrintErrors(g, results)
				Return False
			End If
		End With

		' Reached only with errorState True, so the method returns True here.
		Return errorState
	End Function

	''' <summary>
	''' Prints the static inner-perimeter check and returns whether printing goes on. True means the
	''' check passed. False means VRd,max was exceeded, an error occurred, or no reinforcement was
	''' required and no seismic results exist.
	''' </summary>
	Private Function printInnerPerimeterCalculationStatic(ByRef g As Graphics, results As IETAResults) As Boolean
		Dim compareChar As Char = " "c
		Dim r As String = String.Empty
		Dim pointLoad As String = String.Empty
		With PageFrame
			' The default index "1" prints the control perimeter as u1. Ground slabs and single foundations
			' clear it so the perimeter prints as plain u.
			UIndex = "1"
			' β-scaled static load; for example, VEd 800 with β 1.10 gives 880. It feeds the
			' ground-slab and single-foundation comparisons and every load text.
			Dim VEd As Double = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaFactor

			If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
				UIndex = String.Empty
			End If

			If Pos.Loads.StaticLoad.IsLoadDin4149 Then
				' DIN 4149 positions head the block as the static part because a seismic block
				' follows.
				.OutTextRowf(g, U(InputRessource.AtTheControlPerimeterStatic) & V(" u", UIndex))
			Else
				.OutTextRowf(g, U(InputRessource.AtTheControlPerimeter) & V(" u", UIndex))
			End If

			' When the inner perimeter was calculated with a different perimeter type than the
			' position's own, a row names the type used.
			If Not results.PerimeterType = results.InnerPerimeter.PerimeterType Then
				.OutTextRowf(g, GetFormatCalculatedAsPerimeterTypeString(results.InnerPerimeter.PerimeterType))
			End If

			' Relies on enum order: only slab types whose value is at most PrefabricatedSlab
			' (cast-in-situ and prefabricated slabs) print the u0/d ratio.
			If Pos.Geometry.Slab.SlabType <= SlabTyp.PrefabricatedSlab Then
				' The u0/d ratio is printed without a unit by F; for example, u0 1.2 and d_crit
				' 0.24 give 5. printFormula builds the label u_0 / d_m as a formula object from
				' the Slab.dm name and index.
				Dim printValue = F(results.InnerPerimeter.u0 / results.d_crit, locAppMeasureUnit.MainLinearUnit, False)
				Dim varName = locVarNameService.Items("Slab.dm")
				Dim printFormula = New ASFrame.Formula.Operation With {.Operand1 = New ASFrame.Formula.VarnameOperand With {.Name = "u", .Index = "0"}, .Operator = "/", .Operand2 = New ASFrame.Formula.VarnameOperand With {.Name = varName.Name, .Index = varName.Index}}

				PrintLine(g, InputRessource.AppliedColumnPerimeter, printFormula, printValue, True)

			End If


			' Same 0.1 threshold as the seismic block; the set of rows depends on whether a_crit
			' exists.
			If results.InnerPerimeter.ls_ACrit > 0.1 Then
				Dim iterated As String = String.Empty
				If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then
					If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
						iterated = $" ({InputRessource.Iterative})"
					Else
						iterated = $" ({1:0.0} d)"
					End If
				End If
				PrintLine(g, $"{InputRessource.DistanceToTheControlPerimeter} a</bot/crit/>", String.Empty, V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit) & iterated, True)

				''So kann man  die ausgabe des Wortzusatzes regeln
				If Not results.PerimeterType = results.InnerPerimeter.PerimeterType_Acrit Then
					PrintLine(g, $"{InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>", String.Empty,
							  V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##") & $" ({InputRessource.InternalColumn})", True)
				Else
					PrintLine(g, $"{InputRessource.AreaInsideTheCriticalPerimeter} A</bot/crit/>", String.Empty,
							  V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
				End If
				PrintLine(g, $"{V("u", UIndex)} ({V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit)})",
						  String.Empty, V(results.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit), True)
			Else
				' Without a_crit, u1 prints under u with UIndex, so ground slabs and single
				' foundations show plain u.
				PrintLine(g, V("u", UIndex), String.Empty, V(results.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit), True)
			End If

			' Size factor k = min{1 + √(200/d[mm]); 2}; for example, d = 200 mm gives 2.00 and d =
			' 400 mm gives 1.71.
			PrintLine(g, "k", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", results.kappa.ToString("0.00"), True)

			' ETAD labels C_Rd,c with the DIN EN prefactor resource text, and other codes use the
			' generic prefactor text; both print CRdc with "0.00#".
			If Pos.Common.DesignCode = "ETAD" Then
				PrintLine(g, String.Format(InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
			Else
				PrintLine(g, String.Format(InputRessource.PrefactorFor_Format, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
			End If

			Select Case Pos.Geometry.Slab.SlabType
				' Ground slabs: both v_Rd,c rows end in 2d/a_crit, and the resistance row adds
				' β·A_crit·σ0, with a 0.5 factor when soil pressure is not iterative.
				Case SlabTyp.BottomPlate
					PrintLine(g, V("v", "Rd,c,1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>)</top/1/3/>{Dot}k</bot/c/>{Dot}(f</bot/ck/>)</top/1/2/>{Dot}2d/a</bot/crit/>",
							  V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit), True)

					PrintLine(g, V("v", "Rd,c,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}{Dot}2d/a</bot/crit/>",
							  V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit), True)

					compareChar = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)
					pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{S("b")}"

					If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
						PrintLine(g, $"{V("V", "Rd,c")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
					Else
						PrintLine(g, $"{V("V", "Rd,c")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
					End If

				' Single foundations print the same v_Rd,c rows ending in 2d/a_crit; the
				' resistance row depends on IsSigma0Auto.
				Case SlabTyp.SingleFoundation
					PrintLine(g, V("v", "Rd,c,1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>{Dot}2d/a</bot/crit/>",
							  V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit), True)
					PrintLine(g, V("v", "Rd,c,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}{Dot}2d/a</bot/crit/>",
							  V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit), True)

					compareChar = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)
					If Pos.Loads.StaticLoad.IsSigma0Auto Then
						' With automatic sigma0 on a single foundation, the soil pressure is not
						' added as a term. Instead VRd,c is divided by (1 − A_crit/A).
						r = $"{V("V", "Rd,c")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d / (1 − A</BOT/crit/>/A) = {V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
					Else
						r = $"{V("V", "Rd,c")}+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d + {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
					End If
					pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{S("b")}"

					PrintLine(g, r, compareChar, pointLoad)

				' Other slab types have no a_crit factor and no soil-pressure term: VRd,c =
				' max{v_Rd,c,1; v_Rd,c,2}·u·d.
				Case Else
					PrintLine(g, V("v", "Rd,c,1"), $"C</bot/Rd,c/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>",
							  V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit), True)

					PrintLine(g, V("v", "Rd,c,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}",
							  V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit), True)

					compareChar = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)
					pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{S("b")}"

					PrintLine(g,
							  $"{V("V", "Rd,c")} = </ITA/max/> {{{V("v", "Rd,c,1")}; {V("v", "Rd,c,2")}}} {Dot}{V("u", UIndex)}{Dot}d = {V(results.InnerPerimeter.VRdc, locAppMeasureUnit.PointloadUnit)}",
							  compareChar, pointLoad)
			End Select

			' Extra VRd,max prefactor row when the two C_Rd,c values differ by more than 0.0001;
			' the shared resource text is reused with its approval reference replaced.
			If Pos.Common.DesignCode = "ETAD" AndAlso System.Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
				PrintLine(g, String.Format(InputRessource.PrefactorForX0ToETA120454X1.Replace("ETA 12/0454", "Z-15.1-330"), "V</bot/Rd,max/>", "C</bot/Rd,c/>"), String.Empty,
						  results.InnerPerimeter.CRdc_VRdMax.ToString("0.00#"), True)
			End If

			' VRd,max rows appear only when shear reinforcement is required; the prefactor comes
			' from results.VRdMaxPreFactor rather than a local constant.
			If results.IsReinforcementRequired Then
				compareChar = GetCompareChar(results.InnerPerimeter.VRdmax, results.VEd_x_BetaFactor)

				Select Case Pos.Geometry.Slab.SlabType
					Case SlabTyp.BottomPlate
						' Ground slabs and single foundations compare VRd,max against the locally computed
						' VEd·β, overriding the VEd_x_BetaFactor comparison above.
						compareChar = GetCompareChar(results.InnerPerimeter.VRdmax, VEd)

						' As in the VRd,c row, the non-iterative text inserts 0.5 before A_crit.
						If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
							r = $"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						Else
							r = $"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						End If

					Case SlabTyp.SingleFoundation
						compareChar = GetCompareChar(results.InnerPerimeter.VRdmax, VEd)
						If Pos.Loads.StaticLoad.IsSigma0Auto Then
							r = $"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}({V("V", "Rd,c")}/ (1 − A</BOT/crit/>/A)) = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						Else
							r = $"V</bot/Rd,max/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						End If

					Case Else
						' Same 0.0001 rule and rescaling as the seismic block: V_Rd,c,ETA = VRdc /
						' CRdc · CRdc_VRdMax.
						If Pos.Common.DesignCode = "ETAD" AndAlso System.Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
							r = $"V</bot/Rd,max/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V("V", "Rd,c,ETA")} = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V((results.InnerPerimeter.VRdc / results.InnerPerimeter.CRdc) * results.InnerPerimeter.CRdc_VRdMax, locAppMeasureUnit.PointloadUnit)} = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						Else
							r = $"V</bot/Rd,max/> = {Format(results.VRdMaxPreFactor, "0.0#")}{Dot}{V("V", "Rd,c")} = {V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit)}"
						End If
				End Select

				' Load text for the VRd,max row: the same β-scaled VEd as the VRd,c row.
				pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{S("b")}"

				' Same notice rule as the seismic block, applied to the static VEd and β.
				If (Pos.Common.DesignCode = "ETA" AndAlso
													  results.VRdmax_u0 < results.BetaFactor * Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit)) And
					results.VRdcs_total >= results.VEd_x_BetaFactor Then
					.OutTextRow()
					.OutTextMultiRowf(g, String.Format(InputRessource.ThePunchingShearResistanceWithoutShearRein, results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)), locAppMeasureUnit.PointloadUnit.Symbol))
					.OutTextRow()
				End If

				PrintLine(g, r, compareChar, pointLoad)
			End If

			'Aus ETA-15/0323.pdf ueberprüfen
			'Hier wird auch die Bemessung des Schubbewehrungsanteils zur Einhaltung des unteren Bemessungswertes bzgl. VEd eingehalten! 
			If Not results.IsReinforcementRequired And results.ErrorID = 0 Then
				' ETA reports also show the crushing limit VRdmax_u0 with its formula text before
				' the summary.
				If Pos.Common.DesignCode = "ETA" Then
					.OutTextRow()
					.OutTextMultiRowf(g, InputRessource.MaximumAllowedPunchingShearWebCrushingLimi)
					PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit) & " " & locAppMeasureUnit.PointloadUnit.Symbol), True)
				End If
				.OutTextRow()
				.LineRow(g)
				.OutTextRow(g, InputRessource.NoShearReinforcementRequired)
				.LineRow(g)
				' A reinforcement ratio above MaxRho adds the reference note under the summary.
				If results.Rho > results.MaxRho Then
					.OutTextRow(g, InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
				End If
				' Prefabricated slabs add the bond verification note. The return below is True
				' only when seismic results exist, so the caller then prints the seismic block;
				' otherwise the caller ends with False.
				If Pos.Geometry.Slab.SlabType = SlabTyp.PrefabricatedSlab Then
					.OutTextRow(g, InputRessource.BondVerification)
				End If

				''Seismic
				Return GetSeismicResults() IsNot Nothing

			Else
				' Exceeding VRd,max or any error ends the inner check with False. The notice and
				' errors are printed here only without seismic results; else the caller prints them.
				If VEd > results.InnerPerimeter.VRdmax Or results.ErrorID <> 0 Then
					.OutTextRow()
					If GetSeismicResults() Is Nothing Then
						.LineRow(g)
						.OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
						.LineRow(g)
						PrintErrors(g, results)
					End If
					Return False
				Else
					' The dynamic u_crit rows print only when the static check stayed within
					' VRd,max without error.
					If results.IsDynamicsCalculated Then
						''Dynamische Lasten
						.OutTextRow()
						PrintDynLoadUCrit(g, results)
					End If
				End If
			End If
			' Reached when reinforcement is required and VRd,max holds.
			Return True
		End With
	End Function

	''' <param name="g">The g.</param>
	''' <param name="results">The results.</param>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see></remarks>
	Protected Overrides Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As IETAResults)
		' The static outer block prints first; the seismic block follows only for DIN 4149 loads.
		printOuterPerimeterCalculationStatic(g, results)
		If Pos.Loads.StaticLoad.IsLoadDin4149 Then
			Dim seisResults As IETAResults = GetSeismicResults()
			Dim compareChar As Char = " "c
			Dim r As String = String.Empty
			Dim pointLoad As String = String.Empty
			' The outer seismic load uses BetaRed, as the static outer block does, instead of
			' BetaFactor; 400 with BetaRed 1.05 gives 420.
			Dim VEd_Seismic = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * seisResults.BetaRed
			With PageFrame

				.OutTextRowf(g, U(InputRessource.AtTheOuterPerimeterSeismic) & V(" u", "out"))

				' The seismic outer rows appear only when the seismic results require the outer
				' check; otherwise only the header is printed.
				If seisResults.IsUaRequired Then
					PrintUReq(g, seisResults.OuterPerimeter)
					.OutTextRow()
					PrintLsReq(g, seisResults.OuterPerimeter)

					' Markup token placed where the inner rows use S("b"); it follows V_Ed,E in
					' the load text and, when the flag allows, enters the resistance formula.
					Dim ONE_Dot As String = "</sym/b/>"
					Select Case Pos.Geometry.Slab.SlabType
						Case SlabTyp.BottomPlate
							compareChar = GetCompareChar(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, VEd_Seismic)
							pointLoad = $"{V(VEd_Seismic, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed,E")}{Dot}{ONE_Dot}"

							' UseBottomPlateWithBETA_red adds the token to ΔV_Ed,out and to the
							' A_lsw·σ0 term; otherwise both appear without it.
							If seisResults.OuterPerimeter.UseBottomPlateWithBETA_red Then
								PrintLine(g, $"{V("V", "Rd,c,out")}+ {ONE_Dot}{Dot}</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)}{Dot}{ONE_Dot} = {V(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
							Else
								PrintLine(g, $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
							End If


						' The single-foundation text is built in r: automatic σ0 divides by (1 −
						' A_lsw/A), and an entered σ0 adds A_lsw·σ0.
						Case SlabTyp.SingleFoundation
							compareChar = GetCompareChar(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, VEd_Seismic)
							pointLoad = $"{V(VEd_Seismic, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed,E")}{Dot}{ONE_Dot}"

							If Pos.Loads.StaticLoad.IsSigma0Auto Then
								r = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d / (1 − A</BOT/lsw/>/A) = {V(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
							Else
								r = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
							End If

							PrintLine(g, r, compareChar, pointLoad)

						Case Else
							' Other slab types compare VRdc_a with the seismic load, and their row
							' has no soil-pressure term.
							compareChar = GetCompareChar(seisResults.OuterPerimeter.VRdc_a, VEd_Seismic)
							pointLoad = $"{V(VEd_Seismic, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed,E")}{Dot}{ONE_Dot}"

							PrintLine(g, $"{V("V", "Rd,c,out")} = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d = {V(seisResults.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
					End Select
					' Blank row before the next section.
					.OutTextRow() ''für den nächsten
				End If
			End With
		End If
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="results">The results.</param>
	Private Sub printOuterPerimeterCalculationStatic(ByRef g As Graphics, results As IETAResults)
		Dim compareChar As Char = " "c
		Dim r As String = String.Empty
		Dim pointLoad As String = String.Empty
		With PageFrame
			' Static outer load = VEd · BetaRed; for example, 800 with 1.05 gives 840.
			Dim VEd As Double = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaRed

			.OutTextRow()

			If Pos.Loads.StaticLoad.IsLoadDin4149 Then
				.OutTextRowf(g, U(InputRessource.AtTheOuterPerimeterStatic) & V(" u", "out"))
			Else
				.OutTextRowf(g, U(InputRessource.AtTheOuterPerimeter) & V(" u", "out"))
			End If

			' ErrorID 1020 prints only the exceeded-tension message, filling its placeholder with
			' 5.5, and returns early, so no dynamic rows and no closing blank row follow.
			If results.ErrorID = 1020 Then
				.OutTextRow()
				.OutTextRow(g, String.Format(InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 5.5))
				Return
			Else
				' The outer rows print only when IsUaRequired; otherwise the no-proof-outside
				' message replaces them.
				If results.IsUaRequired Then
					PrintUReq(g, results.OuterPerimeter)

					If Not results.PerimeterType = results.OuterPerimeter.PerimeterType Then
						' The perimeter-type note goes on the same row as u_out,prov, at the
						' current X position and prefixed with ": ".
						.OutTextRowf(g, .Current.X, .Row, ": " & GetFormatCalculatedAsPerimeterTypeString(results.OuterPerimeter.PerimeterType))
					End If

					PrintLsReq(g, results.OuterPerimeter)

					' The A_lsw row prints only when the area exceeds 0.001, and the
					' InternalColumn text follows the same rule as A_crit.
					If results.OuterPerimeter.Acrit_lsw > 0.001 Then

						''So kann man  die ausgabe des Wortzusatzes regeln
						If Not results.PerimeterType = results.OuterPerimeter.PerimeterType_Acrit Then
							PrintLine(g, $"{InputRessource.AreaInsideTheShearReinforcedZone} A</bot/lsw/>", String.Empty,
									  V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##") & $" ({InputRessource.InternalColumn})", True)
						Else
							PrintLine(g, $"{InputRessource.AreaInsideTheShearReinforcedZone} A</bot/lsw/>", String.Empty, V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
						End If
					End If

					Dim ONE_Dot As String = "</sym/b/>"

					' String.Equals is ordinal and case-sensitive, so only exactly "ETAD" selects
					' the DIN EN text; that text carries the C_Rd,c,out symbol in the label and
					' leaves name and index empty.
					If String.Equals(Pos.Common.DesignCode, "ETAD") Then
						PrintLine(g, $"{String.Format(InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,out,1"))} {V("C", "Rd,c,out")}", String.Empty, String.Empty, results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
					Else
						PrintLine(g, String.Format(InputRessource.PrefactorFor_Format, V("v", "Rd,c,out,1")), "C", "Rd,c,out", results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
					End If

					Select Case Pos.Geometry.Slab.SlabType
						Case SlabTyp.BottomPlate
							PrintLine(g, V("v", "Rd,c,out 1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>",
								  V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit), True)

							' The v_min row writes the inner perimeter's vmin factor in its text
							' but prints the outer vmin_a_m2 value.
							PrintLine(g, V("v", "Rd,c,out 2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}",
								  V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit), True)

							' Ground slabs compare VRdc_aAddDeltaVEd with the BetaRed-scaled load
							' computed above.
							compareChar = GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, VEd)
							pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{ONE_Dot}"

							If results.OuterPerimeter.UseBottomPlateWithBETA_red Then
								PrintLine(g, $"{V("V", "Rd,c,out")}+ {ONE_Dot}{Dot}</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)}{Dot}{ONE_Dot} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
							Else
								PrintLine(g, $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out 1")}; {V("v", "Rd,c,out 2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
							End If


						Case SlabTyp.SingleFoundation
							PrintLine(g, V("v", "Rd,c,out 1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>",
								  V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit), True)
							PrintLine(g, V("v", "Rd,c,out 2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}",
								  V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit), True)

							compareChar = GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, VEd)
							pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{ONE_Dot}"
							If Pos.Loads.StaticLoad.IsSigma0Auto Then
								r = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d / (1 − A</BOT/lsw/>/A) = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
							Else
								r = $"{V("V", "Rd,c,out")}+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d + {V("A", "lsw")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}"
							End If

							PrintLine(g, r, compareChar, pointLoad)

						Case Else
							PrintLine(g, V("v", "Rd,c,out,1"), $"C</bot/Rd,c,out/>{Dot}k{Dot}(100{Dot}</sym/#114/></bot/l/>{Dot}f</bot/ck/>)</top/1/3/>",
								  V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit), True)

							PrintLine(g, V("v", "Rd,c,out,2"), $"{V("v", "min")} = {results.InnerPerimeter.vmin_Factor:0.0000}/{V(S("g"), "C")}{Dot}k{T("3/2")}{Dot}{V("f", "ck")}{T("1/2")}",
								  V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit), True)

							' Other slab types compare VRdc_a, without the ΔV term, with the
							' scaled load.
							compareChar = GetCompareChar(results.OuterPerimeter.VRdc_a, VEd)
							pointLoad = $"{V(VEd, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{ONE_Dot}"
							PrintLine(g, $"{V("V", "Rd,c,out")} = </ITA/max/> {{{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}}} {Dot}{V("u", "out, prov")}{Dot}d = {V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit)}", compareChar, pointLoad)
					End Select
				Else
					.OutTextRow()
					.OutTextRow(g, InputRessource.NoProofOutsideRequired)
				End If
			End If
			' The dynamic outer rows print whether or not the outer check was required, but not
			' after the 1020 early return.
			If results.IsDynamicsCalculated Then
				.OutTextRow()
				PrintDynLoadUA(g, results)
			End If

			' Closing blank row after the outer section.
			.OutTextRow()
		End With
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="perimeter">The perimeter.</param>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see><seealso cref="SpecificPrintingETA.PrintUReq" /></remarks>
	Protected Overrides Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
		' Provided outer perimeter length from UAvailable, labelled u_out,prov in the main linear
		' unit.
		PrintLine(g, V("u", "out, prov"), String.Empty, V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit), True)
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="perimeter">The perimeter.</param>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see><seealso cref="SpecificPrintingETA.PrintLsReq" /></remarks>
	Protected Overrides Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
		' Provided length l_s from LsAvailable, labelled l_s,prov in the main linear unit.
		PrintLine(g, V("l", "s, prov"), String.Empty, V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit), True)
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="results">The results.</param>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see><seealso cref="SpecificPrintingETA.PrintVRdcs" /></remarks>
	Protected Overrides Sub PrintVRdcs(g As System.Drawing.Graphics, results As IETAResults)
		' The base class prints the static VRd,c+s check first; the seismic row follows only for
		' DIN 4149 loads.
		MyBase.PrintVRdcs(g, results)
		''the seismic shear forces
		If Pos.Loads.StaticLoad.IsLoadDin4149 Then
			''Recycling Seismic Result
			Dim seisResults As IETAResults = GetSeismicResults()
			With PageFrame
				.OutTextRow()
				''eval compare char
				Dim r As String = String.Empty
				Dim compareChar As Char = " "c
				' Seismic comparison of VRdcs_total with VEd_x_BetaFactor, both taken from the
				' seismic results.
				compareChar = GetCompareChar(seisResults.VRdcs_total, seisResults.VEd_x_BetaFactor)
				''NEW Punching Shear Forces
				r = $"{V(seisResults.VEd_x_BetaFactor, locAppMeasureUnit.PointloadUnit)} = {V("V", "Ed")}{Dot}{S("b")}"
				' Single row: the prefactor comes from the static results (VRdcs_PreFactorVRdc,
				' "0.0##"), with fixed coefficients 3.2 for n1 and 1.6 for n2, while the total and
				' the load come from the seismic results.
				.OutTextRowf(g, $"V</BOT/Rd,c+s/> = {results.VRdcs_PreFactorVRdc.ToString("0.0##")}{Dot}V</BOT/Rd,c/>+ ({3.2.ToString("0.0")}{Dot}n</BOT/1/> + {1.6.ToString("0.0")}{Dot}n</BOT/2/>){Dot}∅</TOP/2/></BOT/sw/>{Dot}f</BOT/ywd/> + {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {V(seisResults.VRdcs_total, locAppMeasureUnit.PointloadUnit)} {compareChar} {r}")
			End With
		End If
	End Sub

	''' <param name="g">The g.</param>
	''' <param name="results">The results.</param>
	''' <returns></returns>
	''' <remarks>inherited from <see cref="SpecificPrintingETA_HDBZ"></see><seealso cref="SpecificPrintingETA.PrintRoh_LT_MinRoh_NA9_3_1_1" /></remarks>
	Protected Overrides Function PrintRoh_LT_MinRoh_NA9_3_1_1(g As System.Drawing.Graphics, results As Contracts.IReinforcementRatioResult) As Boolean
		'NO print Rho min acc to NA9.3.1.1
		Return False
	End Function
#End Region

#Region "Special Print"
#End Region

#Region "Graph Print"
#End Region

End Class
