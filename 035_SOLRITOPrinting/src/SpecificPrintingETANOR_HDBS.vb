' Prints the header and input sections of a shear-reinforcement report for slabs onto a Graphics
' page, specialising the inherited HDB-S printing. PrintHeader must run first: it fetches the
' variable-name service, decides whether there are two supports, builds the per-Beff unit suffix
' and sets the tab stops, then writes the title and disclaimer rows in temporarily reduced fonts.
' PrintInput reads that shared state to write geometry, material and load rows, each with a
' right-side value and, with two supports, a left-side value. The load rows depend on the shear
' reinforcement input type and the slab type. Calculated results replace input values where they
' exist.
Imports System.Drawing
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports ASFrame.Extensions
Imports SOLRITO.Contracts

<HdbSpecificPrinting(0, "101", "ETANOR", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingETANOR_HDBS
	Inherits SpecificPrintingETA_EU_HDBS

	Public Sub New()
		MyBase.New
	End Sub

#Region "From SpecificPrintingHDBS"

	''' <summary>
	''' Must run before PrintInput. It sets _varNameService, _t2Support and _perBeff, which
	''' PrintInput reads. Without it PrintInput fails on the first variable lookup, and the
	''' catch ends the input page with a blank row and the exception's message.
	''' </summary>
	Public Overrides Sub PrintHeader(ByVal g As Graphics, ByVal Page As Int32)
		' The service is fetched again on every header print, so PrintInput and getZFormula always
		' use the one fetched by the latest PrintHeader call.
		_varNameService = ServiceContainer.GetService(Of IVarNameService)()
		' This flag is true only for intermediate supports. It picks the tab layout below, adds
		' the left/right caption row in PrintInput, and decides whether left values are shown for
		' z and the materials.
		_t2Support = Pos.Common.SupportType() = HDBS.ESupportType.IntermediatesSupports
		' _perBeff becomes "/" followed by the formatted Beff symbol. PrintInput appends it to the
		' point-load unit so that VEd,c reads as a force per effective width.
		_perBeff = String.Format("/{0}", V(_varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index))
		' Measures how far the client width falls short of 163, clamped at zero. For example, a
		' width of 150 gives 13, so the one-support tabs become 117, 127 and 152. A width of 170
		' gives 0 and leaves them at 130, 140 and 165.
		Dim wChangeFont As Double = Math.Max(CSng(0), CSng(163) - _PageFrame.ClientBound.Width)
		' The two-support layout moves every stop 25 units left to make room for the second value
		' column. The gaps between the stops (10 and 25) stay the same in both layouts.
		If (Not _t2Support) Then
			tabVarName = 130 - wChangeFont
			tabEquals = 140 - wChangeFont
			tabValue2 = 165 - wChangeFont
		Else
			tabVarName = 105 - wChangeFont
			tabEquals = 115 - wChangeFont
			tabValue2 = 140 - wChangeFont
		End If
		' DirectCast throws if the service returns another type. This sits outside any Try, so the
		' exception reaches the caller of PrintHeader.
		DesignCode = DirectCast(DesignCodeService.Code(), DesignCode)
		' Index 0 requires the entry assembly to carry an AssemblyDescriptionAttribute. Its
		' description is printed as the version text in the second header row.
		Dim AssemblyDescription As String = (CType(System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)(0), System.Reflection.AssemblyDescriptionAttribute)).Description
		With _PageFrame
			Dim s As String = String.Format("{0} {1} {2}", My.Resources.HeaderRessource.ShearReinforcementForSlabs, My.Resources.HeaderRessource.AccordingToCalculationBase, "EN 1992-1-1")
			' Both font switches save the frame's font, print with a temporary one of the same
			' face, and restore the saved font before Using disposes the temporary one. This keeps
			' the frame from holding a disposed font for later rows.
			Using newFont As Font = New Font(.Font.Name, 8.5F)
				Dim astFont As Font = .Font
				.Font = newFont
				.OutTextMultiRowf(g, String.Format("{0} - {1}", "DALNONO", s & String.Format(" ({0})", "NS-EN 1992-1-1/NA:2008")))
				.OutTextRowf(g, String.Format("{0} {1} {2}, {3} {4}", My.Resources.HeaderRessource.DalnonoLanladex, My.Resources.HeaderRessource.CalculationProgramm, "HDB", My.Resources.HeaderRessource.Version, AssemblyDescription))
				.Font = astFont
			End Using
			.OutTextRow(False)
			Using newFont As Font = New Font(.Font.Name, 6.0F)
				Dim astFont As Font = .Font
				.Font = newFont
				.OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
				.Font = astFont
			End Using
			.OutTextRow(False)
		End With
	End Sub

	Public Overrides Sub PrintInput(ByVal g As Graphics, ByVal Page As Int32)
		' At most one of these flags is true. When neither holds, the final branch prints the
		' shear force plus rows that depend on the slab type.
		Dim IsDueToLoad As Boolean = Pos.Common.ShearReinforcementInputType() = HDBS.EShearReinforcementInputType.InputAswReq
		Dim IsDueToForce As Boolean = Pos.Common.ShearReinforcementInputType() = HDBS.EShearReinforcementInputType.InputVd
		' Any failure here, such as a missing variable key or a result of another type, ends
		' the section with one blank row and the exception's message.
		Try
#Region "Input overview positions"
			With _PageFrame
				' The left/right caption row is printed only with two supports. It uses the same
				' tabEquals and tabValue2 stops as the value columns.
				If (_t2Support) Then
					.OutTextRowf(g, String.Format("</TAB/{0}/>   {1}</TAB/{2}/>{3}", tabEquals, B(My.Resources.InputRessource.LeftSide), tabValue2, B(My.Resources.InputRessource.RightSide)))
				End If
				.OutTextRowf(g, B(My.Resources.InputRessource.GeometryAndMaterial))
				'Geometry
				PrintValueLine(g, My.Resources.InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index,
							   Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				PrintValueLine(g, My.Resources.InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index,
							   Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				PrintValueLine(g, My.Resources.InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index,
							   Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				PrintValueLine(g, My.Resources.InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index,
							   Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")
				' The empty label makes the Cu row sit under the concrete cover row as a second
				' value of the same item.
				PrintValueLine(g, "", _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index,
							   Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")
				PrintValueLine(g, My.Resources.InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index,
							   Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				' With results, z is the calculated value, and the left column shows 0 unless
				' there are two supports. IIf evaluates both branches, so Result.Left.z is read
				' either way. Without results, the input Z is shown in both columns.
				If ((Pos.Results IsNot Nothing)) Then
					Dim Result As SOLRITO.Results.EC2CalculationResultHDBS = DirectCast(Pos.Results(), SOLRITO.Results.EC2CalculationResultHDBS)
					PrintValueLine(g, String.Format("{0} {1}", My.Resources.InputRessource.InnerLeverArm, getZFormula()), _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index,
								   Result.Right.z, IIf(_t2Support, Result.Left.z, 0), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				Else
					PrintValueLine(g, String.Format("{0} {1}", My.Resources.InputRessource.InnerLeverArm, getZFormula()), _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index,
								   Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				End If
				' This row is assembled by hand with tab tags rather than through PrintValueLine.
				' The steel grade is the fixed text B500, and the right-hand cell is empty with
				' one support.
				.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</TAB/{4}/>{5} ", tabIndent, My.Resources.InputRessource.ConcreteAndReinforcementSteel, tabEquals, String.Format("{0} / {1}", Pos.MaterialS.Concrete, "B500"), tabValue2, IIf(_t2Support, String.Format("{0} / {1}", Pos.MaterialS.Concrete, "B500"), "")))
				PrintValueLine(g, My.Resources.InputRessource.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name, _varNameService.Items("HDBS.Material.RhoL").Index,
							   Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%", "", "", "0.##")
				' Each aggregate flag that is set adds its own note row at tabIndent. The first
				' one passes an extra format argument for its symbol.
				If (Pos.MaterialS.IsMaximumAggregateSizeD_maxLittle16mm) Then
					_PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>" & My.Resources.InputRessource.MaximumAggregateSizeDMax16Mm, tabIndent, "D</BOT/max/>"))
				End If
				If (Pos.MaterialS.IsCourseAggregateAmountLittle50Procent) Then
					_PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>" & My.Resources.InputRessource.CourseAggregateAmount50, tabIndent))
				End If
				If (Pos.MaterialS.IsSoftRockAsCoarseAggregate) Then
					_PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>" & My.Resources.InputRessource.SoftRockAsCoarseAggregate, tabIndent))
				End If
				.OutTextRow(False)
				.OutTextRowf(g, B(My.Resources.InputRessource.Effects))
				' Required reinforcement is shown in the surface unit followed by "/m²", where
				' ChrW(178) is the superscript two. Its area length comes from the same load
				' sides.
				If (IsDueToLoad) Then
					PrintValueLine(g, My.Resources.InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index,
								   Pos.LoadsS.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), Pos.LoadsS.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m" & ChrW(178), "", "", "0.#")
					PrintValueLine(g, My.Resources.InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
								   Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				ElseIf (IsDueToForce) Then
					' Shear force is always converted to and labelled in kN/m, whatever the
					' application's measure units are.
					PrintValueLine(g, My.Resources.InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
								   Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol, "", "", "0.#")
					PrintValueLine(g, My.Resources.InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
								   Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
				Else
					PrintValueLine(g, My.Resources.InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
								   Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol, "", "", "0.#")
					' Cast-in-situ slabs get area loads, possible line loads and, with results,
					' design shear forces. Any other slab type gets a single soil pressure row,
					' which reuses DistributedGdQd under the Sigma0 symbol.
					If (Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab) Then
						PrintValueLine(g, My.Resources.InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index,
									   Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, _varNameService.Items("HDBS.Loads.DistributedQd").Name, _varNameService.Items("HDBS.Loads.DistributedQd").Index, "0.#")
						' Line-load rows appear only if the right side, or the left side with two
						' supports, has the line-load option and a magnitude above 0.001 kN/m.
						' VB's And and Or do not short-circuit, so every operand is evaluated.
						If ((Pos.LoadsS.Right.LoadOption = ELoadOption.LineLoad And Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001) Or (_t2Support And Pos.LoadsS.Left.LoadOption = ELoadOption.LineLoad And Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001)) Then
							Dim vslgs As Double = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
							Dim vsrgs As Double = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
							Dim vslas As Double = Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
							Dim vsras As Double = Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)
							' Zeroing each side that has no active line load keeps a side's stale
							' inputs out of the report. For example, a right line load of 5 kN/m
							' at 0.3 with the left option not set to line load prints 5 | 0 and
							' 0.3 | 0. The left side is zeroed only by its own option and value,
							' not by _t2Support.
							If (Not Pos.LoadsS.Right.LoadOption = ELoadOption.LineLoad Or Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
								vsrgs = 0
								vsras = 0
							End If
							If (Not Pos.LoadsS.Left.LoadOption = ELoadOption.LineLoad Or Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
								vslgs = 0
								vslas = 0
							End If
							PrintValueLine(g, My.Resources.InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index,
										   vsrgs, vslgs, Lineload.kN_m.Symbol, _varNameService.Items("HDBS.Loads.LineQd").Name, _varNameService.Items("HDBS.Loads.LineQd").Index, "0.#")
							PrintValueLine(g, My.Resources.InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index,
										   vsras, vslas, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, "0.#")
						End If
						' In this branch the input type is never InputAswReq, so both design rows
						' appear whenever results exist. VEd,c carries the per-Beff suffix, while
						' VEd,max uses the bare point-load unit.
						If (Pos.Results IsNot Nothing) Then
							Dim Result As SOLRITO.Results.EC2CalculationResultHDBS = DirectCast(Pos.Results(), SOLRITO.Results.EC2CalculationResultHDBS)
							If (Not Pos.Common.ShearReinforcementInputType() = HDBS.EShearReinforcementInputType.InputAswReq) Then
								PrintValueLine(g, My.Resources.InputRessource.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", Result.Right.VEdc, Result.Left.VEdc, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff, "", "", "0.#")
								PrintValueLine(g, My.Resources.InputRessource.ShearForceDesignAtCutout, "V", "Ed,max", Result.Right.VEdmax, Result.Left.VEdmax, locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.#")
							End If
						End If
					Else
						PrintValueLine(g, My.Resources.InputRessource.SoilPressure, _varNameService.Items("StaticLoad.Sigma0").Name, _varNameService.Items("StaticLoad.Sigma0").Index,
									   Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, "", "", "0.#")
					End If
				End If
				.OutTextRow(False)
			End With
#End Region
		Catch ex As Exception
			_PageFrame.OutTextRow(False)
			_PageFrame.OutTextRow(g, ex.Message)
		End Try
	End Sub

	''' <summary>
	''' PrintInput calls this for both z rows, with or without results. It relies on _varNameService
	''' having been set by PrintHeader.
	''' </summary>
	Protected Overrides Function getZFormula() As String
		' Only the blanket lever arm (DMinus10) gets the suffix " = 0.9 d". String.Format uses the current
		' culture, so the factor can print as "0,9". Other input options leave the label
		' without a formula.
		If Pos.GeometryS.Slab.InputOptions = ESlabInputOption.DMinus10 Then Return String.Format(" = {0} {1}", 0.9, V(Me._varNameService.Items("HDBS.Slab.D").Name, Me._varNameService.Items("HDBS.Slab.D").Index))
		Return String.Empty
	End Function

#End Region

End Class
