' Prints the header, input and result sections of a report for one shear-reinforcement position,
' as tab-tagged rows written through the inherited _PageFrame. PrintHeader has to run first. It
' fetches the variable-name service, sets _t2Support from the support type and recomputes the tab
' columns that PrintInput, PrintCalculation and PrintValueLine read afterwards. When _t2Support is
' true, rows carry a left and a right value column; otherwise only the right-side value appears.
' PrintValueLine formats every label/symbol/value row, and SplitDescription wraps long element
' descriptions at "+" separators to the page width.
Imports System.Drawing
Imports System.Reflection
Imports ASFrame.Extensions
Imports SOLRITO.Results
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

<HdbSpecificPrinting(0, "101", "SIA 262, SIA 262 03", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingSIA262_HDBS
    Inherits SpecificPrintingDefault

    ''' <summary>
    ''' Default column positions. PrintHeader overwrites tabVarName, tabEquals and tabValue2, so
    ''' only rows printed before it use these start values; tabIndent is never changed.
    ''' </summary>
    Dim tabIndent As Double = 5
    Dim tabVarName As Double = 100
    Dim tabEquals As Double = 110
    Dim tabValue2 As Double = 135
    ''' <summary>
    ''' Stays Nothing until PrintHeader assigns it. If PrintInput runs first, indexing it raises a
    ''' NullReferenceException, and PrintInput's Catch prints that message instead.
    ''' </summary>
    Dim _varNameService As IVarNameService = Nothing
    ''' <summary>
    ''' Starts as True, so before PrintHeader runs every row is laid out in two columns.
    ''' </summary>
    Dim _t2Support As Boolean = True
    ''' <summary>
    ''' Besides printing the header, this sets the shared state (_varNameService, _t2Support, the
    ''' tab columns and DesignCode) that the later print methods depend on.
    ''' </summary>
    Public Overrides Sub PrintHeader(g As Graphics, Page As Integer)

        _varNameService = ServiceContainer.GetService(Of IVarNameService)()
        _t2Support = Pos.Common.SupportType.Equals(ESupportType.IntermediatesSupports)

        ' Shifts columns left as the printable width grows, capped at 15. A width of 150 gives 13,
        ' so one-column tabVarName = 115; a width of 140 gives 23, capped to 15. A width above 163
        ' gives a negative value that moves the columns right.
        Dim addonTextPos As Double = Math.Min(15.0F, 163.0F - _PageFrame.ClientBound.Width)

        ' With a single value column there is no right-hand column to fit, so the columns sit 23,
        ' 23 and 25 units further right than in the two-column layout.
        If Not _t2Support Then
            tabVarName = 128 - addonTextPos
            tabEquals = 138 - addonTextPos
            tabValue2 = 165 - addonTextPos
        Else
            tabVarName = 105 - addonTextPos
            tabEquals = 115 - addonTextPos
            tabValue2 = 140 - addonTextPos
        End If
        ' Both casts are DirectCast, so a service or code object of another type raises
        ' InvalidCastException here, before anything is printed.
        DesignCode = DirectCast(DirectCast(DesignCodeService, SellaVia.Common.IDesignCodeService).Code, SOLRITO.Project.DesignCode)
        ' Takes index 0 of the entry assembly's description attributes, so an entry assembly
        ' without an AssemblyDescriptionAttribute throws here. The description text is printed as
        ' the version.
        Dim fv = CType(Assembly.GetEntryAssembly().GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)(0), AssemblyDescriptionAttribute).Description

        With _PageFrame
            Dim designCodeName As String = DesignCode.Approval
            ' An approval exactly equal to the empty string is replaced by a name composed from
            ' two header resources and DesignCode.ToString.
            If String.Equals(designCodeName, String.Empty) Then designCodeName = String.Format("{0} {1} {2}", My.Resources.HeaderRessource.ShearReinforcementForSlabs, My.Resources.HeaderRessource.AccordingToCalculationBase, DesignCode.ToString)

            ' The current font is saved and restored inside the Using block, so the frame is back
            ' on its own font before the temporary font is disposed.
            Using designTypeFont As New Font(.Font.Name, 8.5F)
                Dim f As Font = .Font
                .Font = designTypeFont
                .OutTextMultiRowf(g, String.Format("{0} - {1}", "Meldator AG", designCodeName))
                .OutTextRowf(g, String.Format("{0} {1} {2}, {3} {4}", My.Resources.HeaderRessource.DalnonoLanladex, My.Resources.HeaderRessource.CalculationProgramm, "HDB", My.Resources.HeaderRessource.Version, fv))
                .Font = f
            End Using

            .OutTextRow()

            Using fontSmall As New Font(.Font.Name, 6)
                Dim f As Font = .Font
                .Font = fontSmall
                ' The second argument is passed as the format, with the resource text filling its
                ' single placeholder.
                .OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
                .Font = f
            End Using

            .OutTextRow()
        End With
    End Sub

    ''' <summary>
    ''' Prints input values row by row. Which load rows appear depends on
    ''' ShearReinforcementInputType, slab type and load options. Any exception ends the section with
    ''' its message printed, not propagated.
    ''' </summary>
    Public Overrides Sub PrintInput(g As Graphics, Page As Integer)
        Try
            With _PageFrame
                ' The left/right column heading only makes sense with two value columns, so a
                ' one-sided layout omits it.
                If _t2Support Then
                    .OutTextRowf(g, String.Format("</TAB/{0}/>   {1}</TAB/{2}/>{3}", tabEquals, B(My.Resources.InputRessource.LeftSide), tabValue2, B(My.Resources.InputRessource.RightSide)))
                End If
                .OutTextRowf(g, B(My.Resources.InputRessource.InputValues))

                Dim position = Me.Pos
                ' The two flags select the three input-mode branches below. Any other mode, such
                ' as Calculation, falls through to the slab-type branches.
                Dim calculateShearReinforcement As Boolean = position.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq
                Dim defineShearreinforcement As Boolean = position.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd

                ' In InputVd mode the force is labelled as a design shear force.
                Dim sForceDescription = CStr(IIf(defineShearreinforcement, My.Resources.InputRessource.ShearForceDesign, My.Resources.InputRessource.ShearForce))

                ' End supports print the computation depth "t/3" once; intermediate supports print
                ' "t/2" for both sides. Other support types print neither the depth nor the VEd
                ' row.
                Select Case Pos.Common.SupportType
                    Case ESupportType.EndSupport
                        .OutTextRowf(g, String.Format("</TAB/{0}/>{1}:</TAB/{2}/>{3}", tabIndent, My.Resources.InputRessource.ComputationSupportDepth, tabEquals + 4, "t/3"))

                        If Not calculateShearReinforcement Then
                            ' PrintValueLine takes the right value before the left, but it prints
                            ' the left value in the first column.
                            PrintValueLine(g, sForceDescription, _varNameService("HDBS.Loads.VEd").Name, _varNameService("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), CType(Lineload.kN_m, MeasurementUnit).Symbol)
                        End If
                    Case ESupportType.IntermediatesSupports
                        .OutTextRowf(g, String.Format("</TAB/{0}/>{1}:</TAB/{2}/>{3}</TAB/{4}/>{5}", tabIndent, My.Resources.InputRessource.ComputationSupportDepth, tabEquals + 4, "t/2", tabValue2, "t/2"))
                        If Not calculateShearReinforcement Then
                            PrintValueLine(g, sForceDescription, _varNameService("HDBS.Loads.VEd").Name, _varNameService("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), CType(Lineload.kN_m, MeasurementUnit).Symbol)
                        End If
                End Select

                ' The same support depth is passed for both sides, so both columns show one value.
                PrintValueLine(g, My.Resources.InputRessource.SupportingDepth, _varNameService("HDBS.Support.T").Name, _varNameService("HDBS.Support.T").Index, Pos.GeometryS.Support.T.Value(Linear.mm), Pos.GeometryS.Support.T.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)

                ' Chooses the load rows. InputAswReq shows required reinforcement and area length,
                ' InputVd only area length. Other modes show area, line and point loads for
                ' cast-in-situ slabs, and soil pressure for any other slab type.
                If calculateShearReinforcement Then
                    PrintValueLine(g, My.Resources.InputRessource.RequiredShearReinforcement, _varNameService("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService("HDBS.Loads.RequiredShearReinforcement").Index, position.LoadsS.Right.RequiredShearReinforcement.Value(Surface.mm2), position.LoadsS.Left.RequiredShearReinforcement.Value(Surface.mm2), CType(Surface.mm2, MeasurementUnit).Symbol & "/m²")
                    PrintValueLine(g, My.Resources.InputRessource.AreaLength, _varNameService("HDBS.Loads.AreaLength").Name, _varNameService("HDBS.Loads.AreaLength").Index, position.LoadsS.Right.AreaLength.Value(Linear.mm), position.LoadsS.Left.AreaLength.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                ElseIf defineShearreinforcement Then
                    PrintValueLine(g, My.Resources.InputRessource.AreaLength, _varNameService("HDBS.Loads.AreaLength").Name, _varNameService("HDBS.Loads.AreaLength").Index, position.LoadsS.Right.AreaLength.Value(Linear.mm), position.LoadsS.Left.AreaLength.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                ElseIf (DirectCast(Pos.GeometryS.Slab, IBaseSlab).SlabType = SlabTyp.CastInSituSlab) Then
                    PrintValueLine(g, My.Resources.InputRessource.AreaLoad, _varNameService("HDBS.Loads.DistributedGd").Name, _varNameService("HDBS.Loads.DistributedGd").Index, Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), CType(Distributedload.kN_m2, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.DistributedQd").Name, _varNameService("HDBS.Loads.DistributedQd").Index, "0.##")

                    ' And binds tighter than Or, so this reads: (right side is a line load above
                    ' 0.001 kN/m) Or (two-sided and left side is a line load above 0.001). And/Or
                    ' are not short-circuit, so every operand is evaluated.
                    If Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001 Or (_t2Support And Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001) Then
                        Dim lineGdQdLeftvalue As Double = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                        Dim lineGdQdRightvalue As Double = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                        Dim lineALeftvalue As Double = Pos.LoadsS.Left.LineA.Value(Linear.mm)
                        Dim lineARightvalue As Double = Pos.LoadsS.Right.LineA.Value(Linear.mm)

                        ' A side that does not itself qualify is printed as zeros. For example,
                        ' with a 12 kN/m right line load and a left point load, this row shows
                        ' left 0, right 12.
                        If Not (Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001) Then
                            lineGdQdRightvalue = 0
                            lineARightvalue = 0
                        End If

                        If Not (Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001) Then
                            lineGdQdLeftvalue = 0
                            lineALeftvalue = 0
                        End If

                        ' Passing the distinct Gd and Qd symbols makes PrintValueLine print a
                        ' combined "Gd+Qd" symbol.
                        PrintValueLine(g, My.Resources.InputRessource.LineLoad, _varNameService("HDBS.Loads.LineGd").Name, _varNameService("HDBS.Loads.LineGd").Index, lineGdQdRightvalue, lineGdQdLeftvalue, CType(Lineload.kN_m, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.LineQd").Name, _varNameService("HDBS.Loads.LineQd").Index, "0.##")

                        ' The same symbol is passed as both names, so varName equals varName2 and
                        ' PrintValueLine uses the single-symbol layout with the given format.
                        PrintValueLine(g, My.Resources.InputRessource.SpaceFromBearingEdge, _varNameService("HDBS.Loads.LineA").Name, _varNameService("HDBS.Loads.LineA").Index, lineARightvalue, lineALeftvalue, CType(Linear.mm, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.LineA").Name, _varNameService("HDBS.Loads.LineA").Index, "0.##")
                    End If

                    ' Same qualification and zeroing scheme as the line load above, applied to
                    ' point load, distance and width. The threshold here is 0.001 kN.
                    If Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.PointLoad) And Math.Abs(Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)) > 0.001 Or (_t2Support And Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.PointLoad) And Math.Abs(Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)) > 0.001) Then
                        Dim pointGdQdLeftvalue As Double = Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)
                        Dim pointGdQdRightvalue As Double = Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)
                        Dim pointALeftvalue As Double = Pos.LoadsS.Left.PointA.Value(Linear.mm)
                        Dim pointARightvalue As Double = Pos.LoadsS.Right.PointA.Value(Linear.mm)
                        Dim pointBLeftvalue As Double = Pos.LoadsS.Left.PointB.Value(Linear.mm)
                        Dim pointBRightvalue As Double = Pos.LoadsS.Right.PointB.Value(Linear.mm)

                        If Not (Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.PointLoad) And Math.Abs(Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)) > 0.001) Then
                            pointGdQdRightvalue = 0
                            pointARightvalue = 0
                            pointBRightvalue = 0
                        End If

                        If Not (Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.PointLoad) And Math.Abs(Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)) > 0.001) Then
                            pointGdQdLeftvalue = 0
                            pointALeftvalue = 0
                            pointBLeftvalue = 0
                        End If

                        PrintValueLine(g, My.Resources.InputRessource.PointLoad, _varNameService("HDBS.Loads.PointGd").Name, _varNameService("HDBS.Loads.PointGd").Index, pointGdQdRightvalue, pointGdQdLeftvalue, CType(Pointload.kN, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.PointQd").Name, _varNameService("HDBS.Loads.PointQd").Index, "0.##")

                        PrintValueLine(g, My.Resources.InputRessource.SpaceFromBearingEdge, _varNameService("HDBS.Loads.PointA").Name, _varNameService("HDBS.Loads.PointA").Index, pointARightvalue, pointALeftvalue, CType(Linear.mm, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.PointA").Name, _varNameService("HDBS.Loads.PointA").Index, "0.##")

                        PrintValueLine(g, My.Resources.InputRessource.PointloadWidth, _varNameService("HDBS.Loads.PointB").Name, _varNameService("HDBS.Loads.PointB").Index, pointBRightvalue, pointBLeftvalue, CType(Linear.mm, MeasurementUnit).Symbol, _varNameService("HDBS.Loads.PointB").Name, _varNameService("HDBS.Loads.PointB").Index, "0.##")
                    End If
                Else
                    ' For non-cast-in-situ slabs the DistributedGdQd value is labelled as soil
                    ' pressure. The symbol is a literal tag with index "0", not a lookup in the
                    ' name service.
                    PrintValueLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), CType(Distributedload.kN_m2, MeasurementUnit).Symbol, "", "", "0.##")
                End If

                ' The geometry rows pass one value for both sides, so both columns repeat it.
                PrintValueLine(g, My.Resources.InputRessource.EffectiveSlabWidth, _varNameService("HDBS.Slab.Beff").Name, _varNameService("HDBS.Slab.Beff").Index, Pos.GeometryS.Slab.Beff.Value(Linear.mm), Pos.GeometryS.Slab.Beff.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                PrintValueLine(g, My.Resources.InputRessource.SlabThickness, _varNameService("HDBS.Slab.H").Name, _varNameService("HDBS.Slab.H").Index, Pos.GeometryS.Slab.H.Value(Linear.mm), Pos.GeometryS.Slab.H.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                PrintValueLine(g, My.Resources.InputRessource.EffectiveHeight, _varNameService("HDBS.Slab.D").Name, _varNameService("HDBS.Slab.D").Index, Pos.GeometryS.Slab.D.Value(Linear.mm), Pos.GeometryS.Slab.D.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                PrintValueLine(g, My.Resources.InputRessource.ConcreteCover, _varNameService("HDBS.Slab.Co").Name, _varNameService("HDBS.Slab.Co").Index, DirectCast(Pos.GeometryS.Slab, IBaseSlab).Co.Value(Linear.mm), DirectCast(Pos.GeometryS.Slab, IBaseSlab).Co.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                PrintValueLine(g, My.Resources.InputRessource.ConcreteCover, _varNameService("HDBS.Slab.Cu").Name, _varNameService("HDBS.Slab.Cu").Index, DirectCast(Pos.GeometryS.Slab, IBaseSlab).Cu.Value(Linear.mm), DirectCast(Pos.GeometryS.Slab, IBaseSlab).Cu.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)
                PrintValueLine(g, My.Resources.InputRessource.pressureField, _varNameService("HDBS.Material.Alpha").Name, _varNameService("HDBS.Material.Alpha").Index, Pos.MaterialS.Alpha.Value(Degree.DEG), Pos.MaterialS.Alpha.Value(Degree.DEG), CType(Degree.DEG, MeasurementUnit).Symbol)

                .OutTextRow()
                .OutTextRowf(g, B(My.Resources.InputRessource.Material))
                ' IIf returns Object, so the right column shows the concrete only in two-sided
                ' mode and stays blank otherwise.
                .OutTextRowf(g, String.Format("</TAB/{0}/>{1}:</TAB/{2}/>{3}</TAB/{4}/>{5} ", tabIndent, My.Resources.InputRessource.Material, tabEquals + 4, Pos.MaterialS.Concrete, tabValue2, IIf(_t2Support, Pos.MaterialS.Concrete, "")))
                PrintValueLine(g, My.Resources.InputRessource.Grainsize, _varNameService("HDBS.Material.GrainSize").Name, _varNameService("HDBS.Material.GrainSize").Index, Pos.MaterialS.GrainSize.Value(Linear.mm), Pos.MaterialS.GrainSize.Value(Linear.mm), CType(Linear.mm, MeasurementUnit).Symbol)

                ' These two rows come from calculation results and are skipped when none exist. A
                ' results object of another type makes the CType throw, which the Catch below
                ' reports.
                If Pos.Results IsNot Nothing Then

                    Dim r = CType(Pos.Results, SIA262CalculationResultHDBS)
                    PrintValueLine(g, My.Resources.InputRessource.concreteShearLimit, S("t"), "cd", r.Right.TauCd, r.Left.TauCd, CType(Distributedload.N_mm2, MeasurementUnit).Symbol, "", "", "0.00")
                    PrintValueLine(g, My.Resources.InputRessource.concreteCompressionStrength, "f", "cd", r.Right.fcd, r.Left.fcd, CType(Distributedload.N_mm2, MeasurementUnit).Symbol, "", "", "0.0")

                End If

                .OutTextRow()
            End With
        Catch ex As Exception
            ' The error text is printed inline, so the page continues with the following sections.
            _PageFrame.OutTextRow()
            _PageFrame.OutTextRow(g, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Prints nothing when Results is Nothing. Unlike PrintInput there is no Try, so a failed cast
    ''' of Results propagates to the caller.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)


        With _PageFrame
            If Pos.Results IsNot Nothing Then
                Dim position = Me.Pos

                .OutTextRowf(g, B(My.Resources.InputRessource.Results))

                Dim result As SIA262CalculationResultHDBS = CType(Pos.Results, SIA262CalculationResultHDBS)

                'Input
                If position.Common.ShearReinforcementInputType <> EShearReinforcementInputType.InputAswReq Then
                    PrintValueLine(g, My.Resources.InputRessource.ShearForceDesign, "V", "d", result.Right.Vd, result.Left.Vd, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol, "", "", "0.0")
                End If

                ' Fixed formats per row: the k coefficients use three decimals, except kv and z,
                ' which drop trailing zeros through "0.##".
                PrintValueLine(g, My.Resources.InputRessource.ShearCoefficientWithoutReinforcement, "k", "d", result.Right.kd, result.Left.kd, "", "", "", "0.000")
                PrintValueLine(g, My.Resources.InputRessource.ConcretePressureDiagonalCoefficient, "k", "c", result.Right.kc, result.Left.kc, "", "", "", "0.000")
                PrintValueLine(g, My.Resources.InputRessource.MaxGrainSizeCoefficient, "k", "g", result.Right.kg, result.Left.kg, "", "", "", "0.000")
                PrintValueLine(g, My.Resources.InputRessource.coefficient, "k", "v", result.Right.kv, result.Left.kv, "", "", "", "0.##")

                PrintValueLine(g, My.Resources.InputRessource.InnerLeverArm, "z", "", result.Right.z, result.Left.z, CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol, "", "", "0.##")

                .OutTextRow()

                'Output
                .OutTextRowf(g, B(My.Resources.InputRessource.Resistance))
                PrintValueLine(g, My.Resources.InputRessource.maxShearResistanceWithoutReinforcement, "V", "Rd,c", result.Right.VRdc, result.Left.VRdc, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol, "", "", "0.0")
                PrintValueLine(g, My.Resources.InputRessource.maxShearResistanceWithReinforcement, "V", "Rd,s", result.Right.VRds, result.Left.VRds, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol, "", "", "0.0")
                PrintValueLine(g, My.Resources.InputRessource.maxShearResistanceReinforcement, "V", "Rd,c,max", result.Right.VRdc_max, result.Left.VRdc_max, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol, "", "", "0.0")

                ' Each input mode closes the resistance block with a different line. InputVd
                ' prints a note, InputAswReq prints the provided reinforcement and Calculation
                ' prints the required tension-flange area.
                If position.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd Then
                    .OutTextRowf(g, String.Format("</TAB/{0}/>{1}", tabIndent, My.Resources.InputRessource.AnchorageOfMainReinforcementHasToBeProofedSeperately))
                ElseIf position.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    PrintValueLine(g, My.Resources.InputRessource.AsWProvided, "a", "sw,prov", result.Right.a_sw_prov, result.Left.a_sw_prov, String.Format("{0}/m²", CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit).Symbol), "", "", "0")
                ElseIf position.Common.ShearReinforcementInputType = EShearReinforcementInputType.Calculation Then
                    PrintValueLine(g, My.Resources.InputRessource.TensionFlangeShearReinforcement, "A", "s,Vd", result.Right.AsVd, result.Left.AsVd, CType(Surface.mm2, MeasurementUnit).Symbol, "", "", "0")
                End If

                ' A nonzero ErrorID ends the section after the resistance block, framed by two
                ' rules. The explanatory text and the element list are skipped.
                If result.ErrorID <> 0 Then
                    .OutTextRow()
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                'Ausgabe von Klartext
                Using fontSmall As New Font(.Font.Name, 6)
                    Dim f As Font = .Font
                    .Font = fontSmall
                    .OutTextRowf(g, T(My.Resources.InputRessource.TensionFlangeShearReinforcementAddon, tabIndent))
                    .Font = f
                End Using

                .OutTextRow()
                .LineRow(g)

                ' The element list appears when the right side needs reinforcement, or, in
                ' two-sided mode, when the left does. Otherwise a single not-required line is
                ' printed.
                If (result.Right.IsReinforcementNessessary Or (_t2Support And result.Left.IsReinforcementNessessary)) Then

                    ' Placeholder order: {7} side prefix, {0} count, {1} elements, {4}/{5} the
                    ' ex/ey labels with spacings {2}/{3} and unit {6}. With count 3, sa 150, sb
                    ' 200 and unit mm this yields "<prefix> 3 x [<elements> (ex = 150 mm; ey = 200
                    ' mm)]". The prefix is blank in one-sided mode.
                    Dim rightDescription = String.Format("{7} {0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Right.SumElementsCount, result.Right.SumElements, CType(result.Right, IResultHDBSValues).sa, CType(result.Right, IResultHDBSValues).sb, "ex", "ey", CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol, CStr(IIf(_t2Support, My.Resources.InputRessource.RightSide & ":", "")))

                    Dim leftDescription = String.Format("{7} {0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Left.SumElementsCount, result.Left.SumElements, CType(result.Left, IResultHDBSValues).sa, CType(result.Left, IResultHDBSValues).sb, "ex", "ey", CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol, CStr(IIf(_t2Support, My.Resources.InputRessource.LeftSide & ":", "")))

                    .OutTextRowf(g, B(My.Resources.InputRessource.ChoosenShearElements) & ":", True)

                    ' The left block is printed before the right, matching the left-then-right
                    ' column order of the value rows. In one-sided mode only the right block
                    ' appears.
                    If _t2Support Then

                        Dim leftList = SplitDescription(g, leftDescription)
                        For Each s As String In leftList
                            .OutTextRowf(g, B(s))
                        Next

                        If result.Left.IsShearReinforcementRequiredOutsideOfTheArea Then .OutTextMultiRowf(g, My.Resources.InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)
                    End If

                    Dim rightList = SplitDescription(g, rightDescription)
                    For Each s As String In rightList
                        .OutTextRowf(g, B(s))
                    Next

                    If result.Right.IsShearReinforcementRequiredOutsideOfTheArea Then .OutTextMultiRowf(g, My.Resources.InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)

                Else
                    PageFrame.OutTextRowf(g, My.Resources.InputRessource.shearReinforcementNotRequired)
                End If
                .LineRow(g)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Greedy wrapping: the description is cut at every "+", and trimmed pieces are joined with " +
    ''' " until the measured text would exceed the client width. That line is then emitted ending in
    ''' " + ", and a new line starts with the current piece.
    ''' </summary>
    Private Function SplitDescription(g As Graphics, description As String) As List(Of String)

        Dim values = description.Split("+"c)

        Dim result = New List(Of String)()
        Dim line As String = ""

        For Each Value As String In values


            ' Measures with PageFrame.Font, so the caller must have restored the normal font. For
            ' "3 x [A + B (ex ...)]" the pieces are "3 x [A " and " B (ex ...)]", which rejoin to
            ' "3 x [A + B (ex ...)]" when that fits.
            If g.MeasureString(line + " + " + Value, PageFrame.Font).Width > PageFrame.ClientBound.Width Then
                result.Add(line + " + ")
                line = Value.Trim()
            Else
                ' The separator is added only between pieces, so the first piece on a line is
                ' never preceded by " + ".
                If line.Length > 0 Then
                    line += " + " + Value.Trim()
                Else
                    line += Value.Trim()
                End If
            End If

            ' After the piece at the last array position has been handled, the accumulated line is
            ' flushed so the final fragment is not lost.
            If Array.IndexOf(values, Value) = values.Count - 1 Then
                result.Add(line)
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Writes one row: description at tabIndent, symbol with its index tag at tabVarName, then "="
    ''' and the values from tabEquals. In two-sided mode the left value goes in the first value
    ''' column and the right value at tabValue2. Otherwise only rightValue is printed and leftValue
    ''' is ignored.
    ''' </summary>
    Private Sub PrintValueLine(g As Graphics, description As String, varName As String, varIndex As String, rightValue As Double, leftValue As Double, unit As String, Optional varName2 As String = "", Optional varIndex2 As String = "", Optional format As String = "0.##")

        If _t2Support Then

            ' The combined "name+name2" symbol is used only when both second parts are non-empty
            ' and the names differ. This branch formats values with plain ToString, ignoring
            ' format. For example, 2.456 prints as "2.456", not "2.46".
            If (varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2 Then
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}</TAB/{10}/>{11} {9}", tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, leftValue.ToString(), unit, tabValue2, rightValue.ToString()))
            Else
                ' Single-symbol branch applies format, so with "0.##" a value of 2.456 prints as
                ' "2.46" and 3 prints as "3".
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}</TAB/{8}/>{9} {7}", tabIndent, description, tabVarName, varName, varIndex, tabEquals, leftValue.ToString(format), unit, tabValue2, rightValue.ToString(format)))
            End If
        Else
            If (varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2 Then
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}", tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, rightValue.ToString(), unit))
            Else
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}", tabIndent, description, tabVarName, varName, varIndex, tabEquals, rightValue.ToString(format), unit))
            End If
        End If
    End Sub

End Class
