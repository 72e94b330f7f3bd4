' Prints the short punching-shear report. A default printer writes the input section, a DIN 1045-1
' subclass adds the calculation section, and an ÖNorm97 subclass changes how the loads are
' printed. All output goes row by row through the shared PageFrame, so the order of calls fixes
' the order on the page. The DIN calculation reads its result object from Pos.Results and stops
' early with a not-realised message when a check fails. Otherwise it hands the per-perimeter
' results to a table printer that draws only when the current row lies on the requested page.
Imports SOLRITO.Constants
Imports SOLRITO.IO
Imports SellaVia
Imports System.Drawing
Imports System.Resources
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Data
Imports SellaVia.Formula.Core
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.Measurement.Linear
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Der minimale Printer
''' </summary>
Public Class SpecificShortPrintingDefault
	Inherits SpecificPrintingBase
	Public Sub New()

	End Sub

	''' <summary>
	''' Prints the input block in a fixed order: the case description, then the input-values heading
	''' with loads, slab, column and concrete cover, then after a blank row the material heading
	''' with material and reinforcement. The closing LineRow sits after the Try block, so it is
	''' drawn even when a step throws and the rest of the block is skipped.
	''' </summary>
	Public Overrides Sub PrintInput(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)
		Dim pf As PageFrame = _PageFrame
		Try

			PrintCaseDescription(g, Pos.Common.UnitCase)


			pf.OutTextRowf(g, B(My.Resources.InputRessource.InputValues))
			PrintLoads(g)



			PrintSlab(g)
			PrintColumn(g)
			PrintConcretCover(g)

			pf.OutTextRow()
			pf.OutTextRowf(g, B(My.Resources.InputRessource.Material))
			PrintMaterial(g)
			PrintReinforcement(g)

		Catch ex As Exception

		End Try
		pf.LineRow(g)
		pf = Nothing
	End Sub

End Class


<HdbSpecificPrinting(0, "All", "DIN 1045-1", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingDIN10451
	Inherits SpecificShortPrintingDefault

	Public Sub New()

	End Sub

	''' <summary>
	''' Ermittelt und druckt das reinforcement Berechnungs-Protokoll 
	''' </summary>
	''' <param name="g">Grafik</param>
	Public Overrides Sub PrintCalculation(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)
		Dim r As DIN10451CalculationResult
		' Only a DIN10451CalculationResult is printed; for a missing or different result nothing
		' is written.
		If Not Pos.Results Is Nothing AndAlso TypeOf Pos.Results Is DIN10451CalculationResult Then
			r = CType(Pos.Results, DIN10451CalculationResult)

			Dim LineChar As Char = " "c
			Dim pf As PageFrame = _PageFrame
			' Rejects the case when the provided ratio exceeds the permitted one, with MaxRho
			' rounded to two places and a 0.0001 tolerance. Example: MaxRho 0.0199 rounds to 0.02;
			' Rho 0.0202 gives 0.02 < 0.0201, so the proof stops, while Rho 0.0201 gives 0.02 <
			' 0.0200 and passes.
			If System.Math.Round(r.MaxRho, 2) < r.Rho - 0.0001 Then
				pf.OutTextRow()
				pf.OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, r.Rho, r.MaxRho))
				pf.OutTextRow()
				pf.LineRow(g)
				pf.OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
				pf.LineRow(g)
				Exit Sub
			End If

			' Mirror check for the minimum ratio from moments; when it is not met,
			' PrintComment10529 lists the required minimum reinforcement before the not-realised
			' message.
			If System.Math.Round(r.MinRhoMoments, 2) > r.Rho + 0.0001 Then

				PrintComment10529(g, r)
				pf.OutTextRow()
				pf.LineRow(g)
				pf.OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
				pf.LineRow(g)
				Exit Sub
			End If

			pf.OutTextRow()
			pf.OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) + V(" u", "crit"))

			PrintLine(g, V("u", "crit"), String.Empty, V(r.UCrit, locAppMeasureUnit.MainLinearUnit, True, ""), False)

			' A blank row is written when the perimeter type equals the inner type; otherwise a
			' note naming the inner perimeter type takes that row.
			If r.PerimeterType = r.InnerPerimeterType Then
				pf.OutTextRow()
			Else
				pf.OutTextRow(g, GetFormatCalculatedAsPerimeterTypeString(r.InnerPerimeterType))
			End If

			' The formula strings are display text only; every printed value comes from the result
			' object and nothing is computed here.
			PrintLine(g, "</sym/k/>", "1 + </sqr/2/>(200/d[mm]) </sqr/E/>", r.Kappa.ToString("0.00"))
			PrintLine(g, "v</bot/Ed,crit/>", String.Empty, V(r.VEdCritM, locAppMeasureUnit.LineloadUnit, True, ""), True)

			PrintLine(g, "v</bot/Rd,ct,crit/>", "[" & Format(0.14, "0.00") & "</sym/k/>" & Dot & "(100" & Dot & "</sym/#114/></bot/1,crit/>" & Dot & "f</bot/ck/>)</top/1/3/>]" & Dot & "d", V(r.VRdCtCrit, locAppMeasureUnit.LineloadUnit, True, ""), True)
			PrintLine(g, "v</bot/Rd,ct/>", "v</bot/Rd,ct,crit/>" & Dot & "u</bot/crit/>", V(r.VRdCt, locAppMeasureUnit.PointloadUnit, True, ""), True)

			PrintLine(g, "v</bot/Rd,max/>", Format(1.5, "0.0") & Dot & "v</bot/Rd,ct,crit/>", V(r.VRdMax, locAppMeasureUnit.LineloadUnit, True, ""), True)
			PrintLine(g, "V</bot/Rd,max/>", "v</bot/Rd,max/>" & Dot & "u</bot/crit/>", V(r.VRdMaxCrit, locAppMeasureUnit.PointloadUnit, True, ""), True)

			' Without required shear reinforcement and without error, the comparison of vEd,crit
			' with vRd,ct,crit closes the report. The operator is '<' when vEd,crit is smaller and
			' '=' otherwise, so 120 against 150 prints '<'.
			If Not (r.IsReinforcementRequired) And r.ErrorID = 0 Then
				pf.OutTextRow()

				If r.VEdCritM < r.VRdCtCrit Then LineChar = "<"c Else LineChar = "="c
				PrintLine(g, "v</bot/Ed,crit/> = " & V(r.VEdCritM, locAppMeasureUnit.LineloadUnit, True, ""), LineChar, V(r.VRdCtCrit, locAppMeasureUnit.LineloadUnit, True, "") & " = v</bot/Rd,ct,crit/>")
				pf.LineRow(g)
				pf.OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
				pf.LineRow(g)

				PrintComment10529(g, r)
				Exit Sub
			End If

			' Either exceeding vRd,max or any nonzero ErrorID ends the proof as not realised, and
			' the comparison line is printed with '>'.
			If r.VEdCritM > r.VRdMax Or r.ErrorID <> 0 Then

				pf.OutTextRow()
				PrintLine(g, "v</bot/Ed,crit/> = " & V(r.VEdCritM, locAppMeasureUnit.LineloadUnit, True, ""), ">"c, V(r.VRdMax, locAppMeasureUnit.LineloadUnit, True, "") & " = v</bot/Rd,max/>")
				pf.LineRow(g)
				pf.OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
				pf.LineRow(g)

				Exit Sub
			End If

			' Reached only when reinforcement is required and vEd,crit is within vRd,max; the
			' result object itself is passed as the per-perimeter list for the table.
			PrintValues(g, r, Page)
			PrintComment10529(g, r)
			pf = Nothing
		End If
	End Sub


	''' <summary>
	''' Prints up to two notes: the minimum reinforcement from moments when Rho is below
	''' MinRhoMoments, and the free-edge note when IsDIN10529 is set. Both, one or neither can
	''' appear.
	''' </summary>
	Protected Sub PrintComment10529(ByRef g As System.Drawing.Graphics, ByRef results As DIN10451CalculationResult)

		Dim pf As PageFrame = PageFrame
		If results.Rho < results.MinRhoMoments Then
			pf.OutTextRow()

			' The X and Y minimum ratios are multiplied by the slab depth dm in cm to give areas
			' labelled cm²/m. Any literal two-character \n in the formatted text becomes '|' and
			' is split, so each part is printed as its own row.
			Dim s() As String = String.Format(My.Resources.InputRessource.MinimumMoments, _
				results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm.Value(cm), _
				results.MinRhoMomentsY, results.MinRhoMomentsY * Pos.Geometry.Slab.dm.Value(cm), "cm²/m").Replace("\n", "|").Split(CChar("|"))

			For i As Integer = 0 To s.Length - 1
				pf.OutTextRowf(g, s(i))
			Next
		End If


		If results.IsDIN10529 Then
			pf.OutTextRow()
			pf.OutTextRowf(g, My.Resources.InputRessource.FollowingDIN10451SpecialEdgeReinforcement & V(" s", " w") & U(" < ") & V(100.0, mm, True, ""))
			pf.OutTextRowf(g, My.Resources.InputRessource.NecassaryAlongFreeEdge)
		End If

		pf = Nothing
	End Sub

	''' <summary>
	''' Draws the per-perimeter table with a header row and one row per perimeter; an empty list
	''' prints nothing and leaves the row counter unchanged.
	''' </summary>
	Protected Sub PrintValues(ByRef g As System.Drawing.Graphics, ByVal list As IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451), ByVal Page As Integer)

		Dim pf As PageFrame = _PageFrame

		If list.Count = 0 Then
			pf = Nothing
			Exit Sub
		End If

		Dim X0 As Single = pf.ClientBound.Left
		Dim Width As Single = pf.ClientBound.Right - X0 - 1
		Dim Scale As Single = 0.75

		Dim ta As New Table
		ta.Font = pf.Font
		ta.LineWidth = 0.25F
		ta.FixedCols = 0
		ta.ColorFixed = Color.FromArgb(192, 192, 255)
		ta.OptimizedForFax = Printingoptions.OptimizedForFax
		ta.ColorBlackWhite = Printingoptions.ColorBlackWhite


		Dim CalcOptionDin As DIN1045_1CalcOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of DIN1045_1CalcOption)()
		' The reduction-factor column appears only when outer perimeter options are set, and never
		' for unit cases 1 and 5.
		Dim hasOuterPerimeters As Boolean = CType(CalcOptionDin, InnerOuterPerimeterOptionsBase(Of DIN1045_1CalcOption.InnerPerimeterOptions, DIN1045_1CalcOption.OuterPerimeterOptions)).OuterOptions <> DIN1045_1CalcOption.OuterPerimeterOptions.None
		If Pos.Common.UnitCase = 1 Or Pos.Common.UnitCase = 5 Then
			hasOuterPerimeters = False
		End If
		' Anzahl der Spalten anzeigen 
		Dim colCount As Integer = 7
		If hasOuterPerimeters Then
			colCount = 8
		End If

		' The height gives each of the Count+1 rows 0.75 of the font size; for example, 4
		' perimeters at size 10 give 5 * 10 * 0.75 = 37.5.
		ta.Init(X0, pf.Current.Y, Width, ((list.Count + 1) * pf.Font.Size * Scale), colCount, (list.Count + 1))


		' Only the page being printed draws the table; on other pages the row counter is still
		' advanced so the following output keeps its position.
		If pf.PageOfRow(pf.Row) = Page Then

			ta.Draw(g)

			ta.fTextMatrix(g, 0, 0, "i", FontStyle.Regular)
			ta.fTextMatrix(g, 0, 1, "lw</BOT/i/>", FontStyle.Regular)
			ta.fTextMatrix(g, 0, 2, "u</BOT/i/>", FontStyle.Regular)
			ta.fTextMatrix(g, 0, 3, "v</BOT/Ed,i/>", FontStyle.Regular)
			ta.fTextMatrix(g, 0, 4, "A</BOT/sw,i/>", FontStyle.Regular)
			ta.fTextMatrix(g, 0, 5, "v</BOT/Ed,i,a/>", FontStyle.Regular)
			If hasOuterPerimeters Then
				ta.fTextMatrix(g, 0, 6, "ß</BOT/Ed,i,red/>", FontStyle.Regular)
			End If
			' 6 + colCount - 7 places the last column at index 6 with seven columns and at index 7
			' when the reduction column occupies index 6.
			ta.fTextMatrix(g, 0, 6 + colCount - 7, "v</BOT/Rd,ct,i,a/>", FontStyle.Regular)

			Dim minAswExists As Boolean = False
			For i As Integer = 1 To list.Count
				ta.fTextMatrix(g, i, 0, String.Format("{0}", i.ToString), FontStyle.Regular)
				ta.fTextMatrix(g, i, 1, String.Format("{0}", V(list(i - 1).LsReq, locAppMeasureUnit.MainLinearUnit, True, "")), FontStyle.Regular)
				ta.fTextMatrix(g, i, 2, String.Format("{0}", V(list(i - 1).U, locAppMeasureUnit.MainLinearUnit, True, "")), FontStyle.Regular)
				ta.fTextMatrix(g, i, 3, String.Format("{0}", V(list(i - 1).VEd, locAppMeasureUnit.LineloadUnit, True, "")), FontStyle.Regular)
				' A '*' marks perimeters where the minimum Asw governs; any such mark triggers the
				' footnote after the table.
				ta.fTextMatrix(g, i, 4, String.Format("{0} {1}", V(list(i - 1).Asw, locAppMeasureUnit.AsSurfaceUnit, True, ""), IIf(list(i - 1).IsMinAsw, "*", String.Empty)), FontStyle.Regular)
				ta.fTextMatrix(g, i, 5, String.Format("{0}", V(list(i - 1).VEda, locAppMeasureUnit.LineloadUnit, True, "")), FontStyle.Regular)
				If hasOuterPerimeters Then
					ta.fTextMatrix(g, i, 6, String.Format("{0:0.00#}", list(i - 1).BetaRed), FontStyle.Regular)
				End If
				ta.fTextMatrix(g, i, 6 + colCount - 7, String.Format("{0}", V(list(i - 1).VRdCtA, locAppMeasureUnit.LineloadUnit, True, "")), FontStyle.Regular)

				minAswExists = minAswExists OrElse list(i - 1).IsMinAsw
			Next

			If list.Count > 0 Then
				' Skips the table height rounded up to whole rows, plus one spacing row. With
				' height 37.5 and row height 12 this gives 4 + 1 = 5 rows.
				pf.Row += RoundUp(ta.Height / pf.HeightRow) + 1
			End If

			If minAswExists Then
				pf.OutTextRowf(g, My.Resources.InputRessource.MinimumReinforcementDecisive)
			End If
		Else
			If list.Count > 0 Then
				' On non-drawing pages the height ratio is rounded to one decimal with
				' midpoint-to-even rounding instead of being rounded up.
				pf.Row += System.Math.Round(ta.Height / pf.HeightRow, 1, MidpointRounding.ToEven) + 1
			End If
			Dim minAswExists As Boolean = False
			For i As Integer = 1 To list.Count
				minAswExists = minAswExists OrElse list(i - 1).IsMinAsw
			Next
			' A blank row takes the place of the footnote, so the row advance matches the page
			' that prints it.
			If minAswExists Then
				pf.OutTextRow()
			End If
		End If
		pf = Nothing

	End Sub

End Class

<HdbSpecificPrinting(0, "All", "ÖNorm97", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingOenorm97
	Inherits SpecificShortPrintingDefault

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Replaces the load printing for ÖNorm97: the static VEd, the dynamic VEd as a min/max pair,
	''' the two load-increase factors and, for single foundations, the soil pressure.
	''' </summary>
	Protected Overrides Sub PrintLoads(ByRef g As System.Drawing.Graphics)

		Dim pf As PageFrame = _PageFrame

		Dim valueText As String = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
		Dim unitText As String = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol



		PrintLine(g, My.Resources.InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, valueText, unitText)

		' Min and max are both formatted in the point-load unit and joined with '/'. The line
		' reuses the static VEd label with ',dyn' appended to its index.
		valueText = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & "/" & Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
		PrintLine(g, My.Resources.InputRessource.DynLoad & " (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index & ",dyn", valueText, unitText)

		' The percentage is printed as a factor: 15 percent gives 1 + 15/100, shown as '1.15',
		' with '%' as the unit text.
		valueText = (1 + (Pos.Loads.StaticLoad.LoadIncreasePercent / 100)).ToString("0.00")
		unitText = "%"
		PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, valueText, unitText)
		valueText = (1 + (Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100)).ToString("0.00")
		PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, valueText, unitText)

		' Soil pressure is printed only for single foundations with a positive Sigma0.
		If Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation AndAlso Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
			valueText = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
			unitText = CType(locAppMeasureUnit.DistributedloadUnit, MeasurementUnit).Symbol
			PrintLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", valueText, unitText)
		End If

		pf = Nothing
	End Sub

End Class
