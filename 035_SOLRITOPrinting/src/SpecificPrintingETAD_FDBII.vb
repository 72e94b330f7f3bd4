' Prints the seismic (DIN 4149) additions for the ETAD design code, and extra material notes for
' the ETANOR code, on top of the shared ETA foundation printout. Each override first lets the base
' class print its static output. When the load is flagged as DIN 4149, it then fetches the seismic
' result set and writes matching rows whose indices carry the ",E" suffix. Seismic loads are
' scaled by a beta factor from that result set before being compared with the resistance, and a
' failed comparison or a nonzero error ID turns the inner perimeter proof into a failure. The
' outer perimeter helpers tell static output from seismic output by checking whether they were
' handed the static result set's own outer perimeter object.
Imports System.Drawing
Imports Pririra.Contracts
Imports SOLRITO.Printing.My.Resources
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project

Imports Math = System.Math

''' <summary>
''' Registered for design code ETAD; extends the ETA printout with seismic load rows, seismic
''' control perimeter rows and seismic outer perimeter rows.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAD", True, EPrintingCategory.FDB)>
Public Class SpecificPrintingETAD_FDBII
	Inherits SpecificPrintingETA_FDBII

	''' <summary>
	''' Appended to variable indices and labels so that seismic rows read like their static
	''' counterparts with a trailing E; for example, an index x becomes "x,E".
	''' </summary>
	Private _seismicAddon As String = ",E"

	Protected Overrides Sub PrintLoads(ByRef g As Graphics)
		' The ground slab soil pressure row is kept in a lambda so that it is printed after the
		' load increase rows, and only for ground slabs.
		Dim printCommon =
			Sub(ByRef graphic As Graphics)
				Dim sigmaVal = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
				Dim sigmaAdds = locAppMeasureUnit.DistributedloadUnit.Symbol
				PrintLine(graphic, InputRessource.SoilPressure, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, sigmaVal, sigmaAdds)
			End Sub

		Dim val = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
		Dim adds = locAppMeasureUnit.PointloadUnit.Symbol

		PrintLine(g, InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, val, adds)

		GetStaticResults()
		' Printed as a factor rather than a percentage: an increase of 15 becomes 1 + 15/100 =
		' 1.15, formatted to two decimals.
		val = (1.0 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100.0).ToString("0.00")
		adds = String.Empty
		PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, val, adds)

		' The dynamic load increase row appears only when the maximum dynamic VEd, read in
		' newtons, exceeds 0.001, so a zero dynamic load prints nothing.
		If (Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 0.001) Then
			val = (1.0 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100.0).ToString("0.00")
			adds = String.Empty
			PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, val, adds)
		End If

		If (Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate) Then
			printCommon(g)

			PrintPunchingArea(g)
		End If

		If Pos.Loads.StaticLoad.IsLoadDin4149 Then

			' The seismic block starts with its heading, followed by the seismic VEd row and,
			' where applicable, the seismic soil pressure row.
			PageFrame.OutTextRow(g, InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)

			GetSeismicResults()
			val = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
			adds = locAppMeasureUnit.PointloadUnit.Symbol
			PrintLine(g, $"{InputRessource.PiercingLoad} {InputRessource.Seismic}", locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index + _seismicAddon, val, adds)

			' Seismic soil pressure is shown for ground slabs, and for single foundations only when
			' sigma0 is entered rather than automatic.
			If Pos.Geometry.Slab.SlabType.Equals(SlabTyp.BottomPlate) Or (Pos.Geometry.Slab.SlabType.Equals(SlabTyp.SingleFoundation) And Not Pos.Loads.StaticLoad.IsSigma0Auto) Then
				val = Pos.Loads.StaticLoad.Sigma0Earthquake(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
				adds = locAppMeasureUnit.DistributedloadUnit.Symbol
				PrintLine(g, $"{InputRessource.SoilPressure} {InputRessource.Seismic}", locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index + _seismicAddon, val, adds)

			End If

		End If

	End Sub

	Protected Overrides Function printInnerPerimeterCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
		' The base class prints the static inner perimeter check; its result seeds ok, which the
		' seismic check below can only turn to False.
		Dim ok As Boolean = MyBase.printInnerPerimeterCalculation(g, results)

		' Returns early only when the static proof failed and no seismic results exist. A failed
		' static proof that has seismic results still prints the seismic part before the failure
		' block.
		If Not ok AndAlso GetSeismicResults() Is Nothing Then Return False

		PageFrame.OutTextRow(False)

		With PageFrame

			If Pos.Loads.StaticLoad.IsLoadDin4149 Then

				Dim sr = GetSeismicResults()

				' Load Increase for Seismic
				Dim compareChar As Char = " "c
				Dim output As String = String.Empty
				Dim outputLoad As String = String.Empty

				' Design seismic load: the seismic punching force times beta. For example, 400 kN
				' with beta 1.15 gives 460 kN. This value drives the ground slab comparison and
				' the final pass/fail test.
				Dim _VEdLoadIncreased = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * sr.BetaFactor

				.OutTextRowf(g, U(InputRessource.AtTheControlPerimeterSeismic))

				' When the critical distance is greater than 0.1, prints that distance, the
				' enclosed area and the perimeter length at that distance; otherwise only u1 is
				' printed.
				If sr.InnerPerimeter.ls_ACrit > 0.1 Then
					PrintLine(g, $"{InputRessource.DistanceToTheControlPerimeter} {"a</bot/crit/>" & _seismicAddon}", String.Empty, V(sr.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
					PrintLine(g, $"{InputRessource.AreaInsideTheCriticalPerimeter} {"A</bot/crit/>" & _seismicAddon}", String.Empty, V(sr.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
					PrintLine(g, $"{V("u", UIndex)} ({V(sr.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)}){_seismicAddon}", String.Empty, V(sr.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
				Else
					PrintLine(g, V("u", UIndex & _seismicAddon), String.Empty, V(sr.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
				End If

				' The resistance comparison row is printed only when shear reinforcement is
				' required, while the pass/fail test after this block runs in every case.
				If sr.IsReinforcementRequired Then
					compareChar = GetCompareChar(sr.VRdc_max, sr.VEd_x_BetaFactor)
					' Within this DIN 4149 branch the minimum always brings the factor to 1.4,
					' whether it starts at 1.96 or 1.5 for ground slabs and single foundations.
					Dim compareFactor As Double = 1.96
					If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate OrElse Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then compareFactor = 1.5
					If Pos.Loads.StaticLoad.IsLoadDin4149 Then compareFactor = System.Math.Min(compareFactor, 1.4)

					Select Case Pos.Geometry.Slab.SlabType
						Case SlabTyp.BottomPlate

							If Pos.Common.DesignCode = "ETAD" Then
								' The fixed prefactor 0.12 is printed for ground slabs under
								' design code ETAD only.
								PrintLine(g, String.Format(InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max,E/>", "C</bot/Rd,c/>"), String.Empty, 0.12.ToString("0.00"), True)
							End If

							' For ground slabs, the comparison is redone against VEd,E times
							' beta. Other slab types keep the comparison from above, against
							' sr.VEd_x_BetaFactor.
							compareChar = GetCompareChar(sr.VRdc_max, _VEdLoadIncreased)
							' With iterative soil pressure, the printed formula uses the full
							' A_crit times sigma0 term; the non-iterative case shows that term
							' multiplied by 0.5.
							If DirectCast(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
								outputLoad = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(compareFactor, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(sr.VRdc_max, locAppMeasureUnit.PointloadUnit, True)}"
							Else
								outputLoad = $"V</bot/Rd,max,E/>+ {S("b")}{Dot}</SYM/D/>V</BOT/Ed/> = {Format(compareFactor, "0.0")}{Dot}{V("V", "Rd,c")}+ {S("b")}{Dot}{0.5.ToString("0.0")}{Dot}{V("A", "crit")}{Dot}{V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index)} = {V(sr.VRdc_max, locAppMeasureUnit.PointloadUnit, True)}"
							End If

						' Single foundations leave outputLoad empty, so the comparison row below
						' prints without a left-hand formula.
						Case SlabTyp.SingleFoundation

						Case Else
							' When the two resistance coefficients differ by more than 0.0001,
							' VRdc is shown rescaled. For example, VRdc 200 with CRdc 0.12 and
							' CRdc_VRdMax 0.15 prints 200 / 0.12 × 0.15 = 250.
							If Pos.Common.DesignCode = "ETAD" AndAlso System.Math.Abs(sr.InnerPerimeter.CRdc - sr.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
								outputLoad = $"V</bot/Rd,max,E/> = {Format(compareFactor, "0.0#")}{Dot}{V("V", "Rd,c,ETA")} = {Format(compareFactor, "0.0#")}{Dot}{V(sr.InnerPerimeter.VRdc / sr.InnerPerimeter.CRdc * sr.InnerPerimeter.CRdc_VRdMax, locAppMeasureUnit.PointloadUnit, True)} = {V(sr.VRdc_max, locAppMeasureUnit.PointloadUnit, True)}"
							Else
								outputLoad = $"V</bot/Rd,max,E/> = {Format(compareFactor, "0.0#")}{Dot}{V("V", "Rd,c")} = {V(sr.VRdc_max, locAppMeasureUnit.PointloadUnit, True)}"
							End If
					End Select

					output = $"{V(_VEdLoadIncreased, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{S("b")}"
					' Under design code ETA, a note is printed when the resistance at u0 is below
					' beta times the seismic force while VRdc still covers VEd times beta.
					If Pos.Common.DesignCode = "ETA" AndAlso sr.VRdmax_u0 < sr.BetaFactor * Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) And sr.VRdc >= sr.VEd_x_BetaFactor Then
						.OutTextRow(False)
						.OutTextMultiRowf(g, String.Format(InputRessource.ThePunchingShearResistanceWithoutShearRein, sr.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)), locAppMeasureUnit.PointloadUnit.Symbol))
						.OutTextRow(False)
					End If

					PrintLine(g, outputLoad, compareChar, output)
				End If
				' The seismic proof fails when the beta-scaled load exceeds VRdc_max or the
				' results carry an error, even if no reinforcement was required.
				If _VEdLoadIncreased > (sr.VRdc_max) Or sr.ErrorID <> 0 Then ok = False
			End If

			' The failure block draws the notice between two lines, lists the errors from the
			' static results and returns False.
			If Not ok Then
				.OutTextRow(False)
				.LineRow(g)
				.OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
				.LineRow(g)
				PrintErrors(g, results)
				Return False
			End If
		End With
		Return ok
	End Function

	Protected Overrides Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As IETAResults)
		MyBase.printOuterPerimeterCalculation(g, results)

		If Pos.Loads.StaticLoad.IsLoadDin4149 Then

			Dim sr = GetSeismicResults()

			Dim compareChar As Char = " "c
			Dim output As String = String.Empty
			Dim outputLoad As String = String.Empty
			' The outer perimeter uses BetaRed instead of BetaFactor, so the same seismic force
			' can give a different design load here than at the control perimeter.
			Dim _VEdLoadIncreased = Pos.Loads.StaticLoad.PunchingShearforceEarthquake.Value(locAppMeasureUnit.PointloadUnit) * sr.BetaRed

			With PageFrame
				.OutTextRowf(g, U(InputRessource.AtTheOuterPerimeterSeismic) & V(" u", "out"))
				' sr.OuterPerimeter is not the static results' object, so PrintUReq and PrintLsReq
				' label these rows with the seismic suffix.
				PrintUReq(g, sr.OuterPerimeter)
				.OutTextRow(False)
				PrintLsReq(g, sr.OuterPerimeter)

				PrintBetaRed(g, sr)

				Dim s = "</sym/b/>"
				' Beta gets the red subscript in every unit case except 1, 5, 8 and 9, where plain
				' beta is printed.
				If Not Pos.Common.UnitCase = 1 And
					Not Pos.Common.UnitCase = 5 And
					Not Pos.Common.UnitCase = 8 And
					Not Pos.Common.UnitCase = 9 Then
					s &= "</bot/red/>"
				End If

				' Compares the outer perimeter resistance with the BetaRed-scaled seismic load
				' computed above.
				compareChar = GetCompareChar(sr.OuterPerimeter.VRdc_aAddDeltaVEd, _VEdLoadIncreased)
				output = $"{V(_VEdLoadIncreased, locAppMeasureUnit.PointloadUnit, True)} = {V("V", "Ed,E")}{Dot}{s}"
				PrintLine(g, $"{V("V", "Rd,c,out,E")} = </ITA/max/> {"{"}{V("v", "Rd,c,out,1")}; {V("v", "Rd,c,out,2")}{"}"} {Dot}{V("u", "out, prov")}{Dot}d = {V(sr.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)}", compareChar, output)
				.OutTextRow(False)
			End With
		End If

	End Sub

	''' <summary>
	'''   Druckt den Perimeter-Ureq
	''' </summary>
	''' <param name="g">The g.</param>
	''' <param name="perimeter">The perimeter.</param>
	Protected Overrides Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
		Dim check As Char = GetCompareChar(perimeter.UReq, perimeter.UAvailable)
		Dim input As String = $"{V("u", "out, req")} = {V(perimeter.UReq, locAppMeasureUnit.MainLinearUnit, True)}"
		Dim output As String = $"{V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True)} = {V("u", "out, prov")}"

		' This is a reference comparison: only the exact object held by the static results counts
		' as static. Any other perimeter, such as the seismic one, gets the ",E" label on the
		' required length, while the provided side stays the same.
		If perimeter IsNot GetStaticResults().OuterPerimeter Then
			input = $"{V("u", "out, req,E")} = {V(perimeter.UReq, locAppMeasureUnit.MainLinearUnit, True)}"
			output = $"{V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True)} = {V("u", "out, prov")}"
		End If
		' Written as a single text row, with the comparison character placed between the required
		' and provided lengths.
		_PageFrame.OutTextRowf(g, $"{input} {check} {output}", False)
	End Sub

	''' <summary>
	'''   Druckt den Perimeter-lsReq
	''' </summary>
	''' <param name="g">The g.</param>
	''' <param name="perimeter">The perimeter.</param>
	Protected Overrides Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of EnumDictionary.PerimeterType))
		' Compares the required stud distance with the available one, mirroring PrintUReq.
		Dim check As Char = GetCompareChar(perimeter.LsReq, perimeter.LsAvailable)
		Dim input As String = $"{V("l", "s, req")} = {V(perimeter.LsReq, locAppMeasureUnit.MainLinearUnit, True)}"
		Dim output As String = $"{V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True)} = {V("l", "s, prov")}"

		' Same reference test as in PrintUReq: any perimeter other than the static results' own
		' object is labelled as seismic.
		If perimeter IsNot GetStaticResults().OuterPerimeter Then
			input = $"{V("l", "s, req,E")} = {V(perimeter.LsReq, locAppMeasureUnit.MainLinearUnit, True)}"
			output = $"{V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True)} = {V("l", "s, prov")}"
		End If
		' Unlike PrintUReq, this row goes through PrintLine with separate input, comparison and
		' output parts.
		PrintLine(g, input, check, output)
	End Sub

End Class

''' <summary>
''' Registered for design code ETANOR; adds concrete aggregate notes to the material section and
''' suppresses the minimum reinforcement ratio output.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETANOR", True, EPrintingCategory.FDB)>
Public Class SpecificPrintingETANOR_FDBII
	Inherits SpecificPrintingETA_FDBII

	Protected Overrides Sub PrintMaterial(ByRef g As Graphics)
		MyBase.PrintMaterial(g)

		Dim opNOR = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)()
		' If the slab has no NOR material options, only the base material rows are printed.
		If opNOR Is Nothing Then Return
		If opNOR.IsMaximumAggregateSizeD_maxLittle16mm Then _PageFrame.OutTextRowf(g, String.Format(InputRessource.MaximumAggregateSizeDMax16Mm, "D</BOT/max/>"))
		If opNOR.IsCourseAggregateAmountLittle50Procent Then _PageFrame.OutTextRow(g, InputRessource.CourseAggregateAmount50)
		If opNOR.IsSoftRockAsCoarseAggregate Then _PageFrame.OutTextRow(g, InputRessource.SoftRockAsCoarseAggregate)
	End Sub

	''' <summary>
	''' Returns False without printing anything and without calling the base implementation.
	''' </summary>
	Protected Overrides Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean
		Return False
	End Function

End Class
