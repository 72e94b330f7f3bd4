' ReSharper disable InconsistentNaming
Imports SOLRITO.Graphic2D
Imports SOLRITO.Results
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Base
Imports SellaVia.Extensions
Imports SellaVia.Log
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports UtilCSharp
Imports SOLRITO.Printing.My.Resources

''' <summary>
''' Adds no members, so all printing comes from SpecificPrintingSIA262_2013_HDBS; the attribute
''' arguments are the only thing that sets this class apart from its base.
''' </summary>
<HdbSpecificPrinting(0, "101", "SIA 262:2013, SIA 262:2013 03", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingSIA262_HDBS
	Inherits SpecificPrintingSIA262_2013_HDBS

End Class

''' <summary>
''' Adds printing for SWE results to the default short printout. The attribute tags it with the
''' "All" and "SWE" arguments and category HDB.
''' </summary>
<HdbSpecificPrinting(0, "All", "SWE", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingSWE
	Inherits SOLRITO.Printing.SpecificShortPrintingDefault

	''' <summary>
	''' Prints inner perimeter values first. It then takes one of three ends: no reinforcement
	''' needed, a failed proof, or outer perimeter values followed by the element list.
	''' </summary>
	Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
		' Any other result type, or no result, leaves the calculation section empty, because the
		' whole body is inside this check.
		If Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is SWECalculationResult Then
			Dim result As SWECalculationResult = CType(Pos.Results, SWECalculationResult)
			With Me._PageFrame
				' The 0.0001 margin stops rounding noise from failing the check. With MaxRho 0.012
				' and Rho 0.01205, the limit is 0.01195, so printing goes on. With Rho 0.0125, the
				' limit is 0.0124 and the proof stops here.
				If result.MaxRho < result.Rho - 0.0001 Then
					.OutTextRow(False)
					.OutTextRowf(g, String.Format(InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, result.Rho, result.MaxRho))
					.OutTextRow(False)

					.LineRow(g)
					.OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
					.LineRow(g)
					' Leaves before any perimeter value is printed, so the page shows only the
					' ratio message and the failure notice.
					Return
				End If
				'Nachweis ohne Durchsteckbewehrung
				.OutTextRow(False)
				.OutTextRowf(g, B(String.Format("{0} {1}", InputRessource.Results, InputRessource.AtTheControlPerimeter)))
				' Each value is formatted with the format of its own unit, and the unit symbol
				' goes to PrintLine separately. The two strings passed before it are a symbol and
				' its subscript, here u with subscript crit.
				Dim s As String = result.InnerPerimeter.UCrit.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))
				Dim symb As String = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.LengthOfPerimeter, "u", "crit", s, symb)

				s = result.InnerPerimeter.DIdBHB.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.IdeallyCircularColumnDiameter, "d", "id,BHB", s, symb)

				s = result.InnerPerimeter.UBHB.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.PerimeterAsEdgeColumn, "u", "1,BHB", s, symb)

				s = result.InnerPerimeter.FV1Id.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.IdealPunchingShearResistance, "f", "v1,id", s, symb)

				s = result.InnerPerimeter.FV1.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.PunchingShearResistanceWithoutShearInserts, "f", "v1", s, symb)

				s = result.VRdBHB.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.ShearCapacityWithoutPunchingShearReinforcement, "V", "Rd,BHB", s, symb)

				s = result.VRdMaxHDB.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit)))
				symb = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol
				Me.PrintLine(g, InputRessource.MaximumShearCapacityWithDoubleHeadedStuds, "V", "Rd,max,SOLRITO", s, symb)

				.OutTextRow(False)
				' The branches are tested in order. An ErrorID other than zero never reaches the
				' first branch, so it always lands in the failure branch, even when no
				' reinforcement is required.
				If result.IsReinforcementRequired = False And result.ErrorID = 0 Then
					'Keine Durchsteckbewehrung erforderlich
					.LineRow(g)
					.OutTextRow(g, InputRessource.NoShearReinforcementRequired)
					.LineRow(g)
				ElseIf result.VEd > result.VRdMaxHDB Or result.ErrorID <> 0 Then
					'Nachweis gescheitert
					.OutTextRow(False)
					' Builds one formula row from literal symbols and inline tag sequences. The
					' only computed value is the formatted VRdMaxHDB at the end.
					Dim vRdMaax As String = String.Format("{0} {1} {2} {1} </SYM/{3}/> {1} {4}</BOT/{5}/></top/{6}/> {1} {7}</BOT/{8}/> = {9}", "n", Dot, "m", "p", "d", "s", "2", "f", "sw", V(result.VRdMaxHDB, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit), True, ""))
					' The right-hand side begins with the formatted VEdBetaFactor, followed by
					' fixed constants and symbols written as text.
					Dim vedv As String = String.Format("{0} = {1} {2} (</SYM/{3}/> - {4}) {2} {5}</BOT/{6}/>!!!", V(result.VEdBetaFactor, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit), True, ""), "1.25", Dot, "k", "0.4", "f", "sd")
					.OutTextRowf(g, String.Format("{0} {1} {2}", vRdMaax, ">"c, vedv))
					.LineRow(g)
					.OutTextRowf(g, InputRessource.ProofOfPunchingShearResistanceNotRealised)
					.LineRow(g)
					' Skips the outer perimeter section and the element list once the failure
					' notice is printed.
					Exit Sub
				Else
					'Nachweis am Aussenumfang
					.OutTextRowf(g, B(String.Format("{0} {1}", InputRessource.Results, InputRessource.AtTheOuterPerimeter)))

					' Required and available values share one cell, joined by " / ". The unit
					' symbol set on the next line is reused for the perimeter row below, since
					' both rows use the main linear unit.
					s = result.OuterPerimeter.LsReq.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit))) & " / " & result.OuterPerimeter.LsAvailable.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))
					symb = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
					Me.PrintLine(g, InputRessource.LengthOfRail & " (" & InputRessource.Required & " / " & InputRessource.Available & ")", "l", "s", s, symb)
					s = result.OuterPerimeter.UReq.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit))) & " / " & result.OuterPerimeter.UAvailable.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))
					Me.PrintLine(g, InputRessource.LengthOfPerimeter & "(" & InputRessource.Required & " / " & InputRessource.Available & ")", "u", "out,ef", s, symb)

					s = result.OuterPerimeter.FV1A.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit)))
					symb = CType(locAppMeasureUnit.MaterialDistributedloadUnit, MeasurementUnit).Symbol
					Me.PrintLine(g, InputRessource.PunchingShearResistanceWithoutShearInserts, "f", "v1,a", s, symb)

					s = result.VRdCtAHDB.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit)))
					symb = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol
					Me.PrintLine(g, InputRessource.PermittedPunchingShearLoadAtTheOuterPerimeter, "V", "Rd,cta", s, symb)

					.OutTextRow(False)

					'Durchstanzwiderstand mit Durchsteckbewehrung
					s = result.VRdSy.ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit)))
					symb = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol
					Me.PrintLine(g, InputRessource.ResistanceWithPunchingShearReinforcement, "V", "Rd,sy", s, symb)

					.OutTextRow(False)
					' The element list is printed only in this branch, after the outer perimeter
					' values and the resistance with reinforcement.
					Me.PrintElements(g, result)
				End If

			End With
		End If
	End Sub

	''' <summary>
	''' Writes one row that joins concrete, steel and safety class with " / ".
	''' </summary>
	Protected Overrides Sub PrintMaterial(ByRef g As Graphics)
		' The steel name is looked up by the key "Slab.Steel." followed by the text of the steel
		' value, so the key depends on that value's ToString output.
		Dim txt As String = String.Concat(Pos.Geometry.Slab.Concrete, " / ", V(locVarNameService.Items("Slab.Steel." & Pos.Geometry.Slab.Steel.ToString)))
		' GetMaterialOption returns the SWE options attached to the slab. When there are none, the
		' row shows Klasse_3 instead of a stored class.
		Dim mat = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SWEMaterialOptions)()
		If mat IsNot Nothing Then
			txt &= String.Format(" / {0}", mat.SafetyClass)
		Else
			txt &= String.Format(" / {0}", SWEMaterialOptions.eSweSafetyClass.Klasse_3)
		End If

		' The row is plain text with no unit, so the symbol, the symbol name and the subscript are
		' all passed empty.
		Dim symbol As String = String.Empty
		Me.PrintLine(g, String.Concat(InputRessource.ConcreteSteel, String.Format(" / {0}", InputRessource.SafetyClass)), String.Empty, String.Empty, txt, symbol)

	End Sub

End Class
