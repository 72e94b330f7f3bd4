' Prints the header, the input values and the calculation results of a slab shear-reinforcement
' position as tab-aligned text rows on PageFrame. PrintHeader must run before the other print
' methods, because it fetches the variable-name service, sets the two-sided flag from the support
' type and computes the tab stops that PrintInput, PrintCalculation and PrintValueLine all read.
' With intermediate supports, each value row shows a left column and a right column. With any
' other support type, only the right-side value is printed. SplitDescription wraps the list of
' chosen elements across rows at its plus signs.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Results
Imports SellaVia.Measurement
Imports SOLRITO.Printing.My.Resources

<HdbSpecificPrinting(0, "101", "SIA 262:2013, SIA 262:2013 03", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingSIA262_2013_HDBS
    Inherits SpecificPrintingDefault

    ''' <summary>
    ''' Left indent for every description column. Unlike the next three tab stops, PrintHeader never
    ''' changes it.
    ''' </summary>
    Private tabIndent As Double = 5
    ''' <summary>
    ''' Starting value only: PrintHeader overwrites this and the next two tab stops before any rows
    ''' are printed.
    ''' </summary>
    Private tabVarName As Double = 100
    Private tabEquals As Double = 110
    Private tabValue2 As Double = 135

    ''' <summary>
    ''' Stays Nothing until PrintHeader runs. PrintInput reads symbol names and indices from it
    ''' through keys such as "HDBS.Loads.VEd".
    ''' </summary>
    Dim _varNameService As SOLRITO.Contracts.IVarNameService = Nothing

    ''' <summary>
    ''' Starts True, so without a PrintHeader call the rows use the two-column layout and the
    ''' placeholder tab stops.
    ''' </summary>
    Dim _t2Support As Boolean = True

    Public Overrides Sub PrintHeader(g As Graphics, Page As Integer)

        ' Refreshed on every header print, so the input rows always use the service that is
        ' current when the page is printed.
        _varNameService = ServiceContainer.GetService(Of Contracts.IVarNameService)

        ' Two-sided output is used only for intermediate supports. Every other support type prints
        ' a single right-side column.
        Me._t2Support = Me.Pos.Common.SupportType.Equals(SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports)

        ' Shifts the tab stops by the narrowness of the client area, up to 15. A width of 150
        ' gives Shift 13, so tabVarName becomes 115 in one-sided mode. A width of 170 gives -7,
        ' which moves the columns right to 135.
        Dim Shift As Double = Math.Min(15, 163 - PageFrame.ClientBound.Width)

        ' One-sided layout puts its stops 23 to 25 units further right than the two-sided layout,
        ' because it needs no second value column.
        If Not _t2Support Then
            tabVarName = 128 - Shift
            tabEquals = 138 - Shift
            tabValue2 = 165 - Shift
        Else
            tabVarName = 105 - Shift
            tabEquals = 115 - Shift
            tabValue2 = 140 - Shift
        End If

        ' Casts the current design code so that its approval text and its string form can go into
        ' the header.
        Me.DesignCode = DirectCast(Me.DesignCodeService.Code, Project.DesignCode)

        Dim version As String
        Dim assembly = Reflection.Assembly.GetEntryAssembly()
        ' Expects the entry assembly to carry an AssemblyDescriptionAttribute. Its Description
        ' text is printed as the program version.
        Dim att = assembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)(0)
        version = (CType(att, System.Reflection.AssemblyDescriptionAttribute)).Description

        With PageFrame
            Dim Condition = Me.DesignCode.Approval
            ' When the design code has no approval text, a condition text is built from the
            ' resource phrases and the design code's name.
            If String.Equals(Condition, String.Empty) Then
                Condition = $"{HeaderRessource.ShearReinforcementForSlabs} {HeaderRessource.AccordingToCalculationBase} {Me.DesignCode.ToString()}"
            End If

            ' The original font is put back before the Using block ends, so PageFrame never keeps
            ' a reference to the disposed 8.5-point font.
            Using ThisFont = New Font(.Font.Name, 8.5F)
                Dim fon = .Font
                .Font = ThisFont
                .OutTextMultiRowf(g, $"{"Meldator AG"} - {Condition}")
                .OutTextRowf(g, $"{HeaderRessource.DalnonoLanladex} {HeaderRessource.CalculationProgramm} {"HDB"}, {HeaderRessource.Version} {version}")
                .Font = fon
            End Using
            ' Empty row that separates the title rows from the small-print notice.
            .OutTextRow(False)
            ' Same swap-and-restore pattern, this time for the 6-point notice text.
            Using ThisFont = New Font(.Font.Name, 6.0F)
                Dim fon = .Font
                .Font = ThisFont
                .OutTextMultiRowf(g, HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
                .Font = fon
            End Using
            .OutTextRow(False)
        End With
    End Sub


    Public Overrides Sub PrintInput(g As Graphics, Page As Integer)
        Try
            With PageFrame

                ' Column headings for the two-sided layout. LeftSide sits at tabEquals and
                ' RightSide at tabValue2, matching the column order that PrintValueLine uses.
                If Me._t2Support Then
                    .OutTextRowf(g, $"</TAB/{tabEquals}/>   {B(InputRessource.LeftSide)}</TAB/{tabValue2}/>{B(InputRessource.RightSide)}")
                End If

                .OutTextRowf(g, B(InputRessource.InputValues))

                With Me.Pos
                    ' Only one of these two flags can be True. When both are False, the input type
                    ' is neither InputAswReq nor InputVd, and the load block below prints the
                    ' loads instead.
                    Dim InputShearReinforcement As Boolean = .Common.ShearReinforcementInputType = Contracts.HDBS.EShearReinforcementInputType.InputAswReq
                    Dim DesignShearReinforcement As Boolean = .Common.ShearReinforcementInputType = Contracts.HDBS.EShearReinforcementInputType.InputVd
                    ' The design shear force label is used when the input type is InputVd.
                    Dim VEdName As String = IIf(DesignShearReinforcement, InputRessource.ShearForceDesign, InputRessource.ShearForce)

                    Select Case Me.Pos.Common.SupportType
                        Case ESupportType.EndSupport
                            ' End supports show one calculation depth, t/3. Intermediate supports
                            ' show t/2 in both columns.
                            PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ComputationSupportDepth}</TAB/{tabEquals + 4}/>{"t/3"}")
                            If Not InputShearReinforcement Then
                                ' The shear force row is skipped when the reinforcement itself is
                                ' given as input (InputAswReq).
                                PrintValueLine(g, VEdName, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, .LoadsS.Right.VEd.Value(Lineload.kN_m), .LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)
                            End If
                        Case ESupportType.IntermediatesSupports
                            PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ComputationSupportDepth}:</TAB/{tabEquals + 4}/>{"t/2"}</TAB/{tabValue2}/>{"t/2"}")
                            If Not InputShearReinforcement Then
                                PrintValueLine(g, VEdName, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, .LoadsS.Right.VEd.Value(Lineload.kN_m), .LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)
                            End If
                    End Select

                    ' The support depth belongs to both sides, so the same value goes to both
                    ' columns.
                    PrintValueLine(g, InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index, .GeometryS.Support.T.Value(Linear.mm), .GeometryS.Support.T.Value(Linear.mm), Linear.mm.Symbol)


                    ' The input type decides which block prints. InputAswReq shows the
                    ' given reinforcement and area length, InputVd shows only the area length,
                    ' and any other type shows the loads.
                    If InputShearReinforcement Then
                        PrintValueLine(g, InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index, .LoadsS.Right.RequiredShearReinforcement.Value(Surface.mm2), .LoadsS.Left.RequiredShearReinforcement.Value(Surface.mm2), $"{Surface.mm2.Symbol}/m²")
                        PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, .LoadsS.Right.AreaLength.Value(Linear.mm), .LoadsS.Left.AreaLength.Value(Linear.mm), Linear.mm.Symbol)
                    ElseIf DesignShearReinforcement Then
                        PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, .LoadsS.Right.AreaLength.Value(Linear.mm), .LoadsS.Left.AreaLength.Value(Linear.mm), Linear.mm.Symbol)
                    Else
                        ' Cast-in-situ slabs print area, line and point loads. Any other slab type prints only
                        ' the soil pressure.
                        If (DirectCast(.GeometryS.Slab, Contracts.IBaseSlab).SlabType = EnumDictionary.SlabTyp.CastInSituSlab) Then

                            PrintValueLine(g, InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index, .LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), .LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, _varNameService.Items("HDBS.Loads.DistributedQd").Name, _varNameService.Items("HDBS.Loads.DistributedQd").Index)

                            ' The line-load rows appear when the right side has a line load above
                            ' 0.001 kN/m in magnitude, or, in two-sided mode, when the left side
                            ' has one. Smaller magnitudes count as no load.
                            If (.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.LineLoad) And (Math.Abs(.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001)) _
                               Or (Me._t2Support And (.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.LineLoad) And (Math.Abs(.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001))) Then
                                Dim PrintLeftLine As Double = .LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                                Dim PrintRightLine As Double = .LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                                Dim PrintLeftLineA As Double = .LoadsS.Left.LineA.Value(Linear.mm)
                                Dim PrintRightLineA As Double = .LoadsS.Right.LineA.Value(Linear.mm)

                                ' A side without its own active line load is forced to 0. For
                                ' example, a right line load next to a left point load prints 0 in
                                ' the left column.
                                If Not (.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.LineLoad) And (Math.Abs(.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001)) Then
                                    PrintRightLine = 0
                                    PrintRightLineA = 0
                                End If

                                If Not (.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.LineLoad) And (Math.Abs(.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001)) Then
                                    PrintLeftLine = 0
                                    PrintLeftLineA = 0
                                End If

                                ' Passing both the LineGd and LineQd names makes PrintValueLine
                                ' print the combined symbol form with unformatted values.
                                PrintValueLine(g, InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index, PrintRightLine, PrintLeftLine, Lineload.kN_m.Symbol, _varNameService.Items("HDBS.Loads.LineQd").Name, _varNameService.Items("HDBS.Loads.LineQd").Index)
                                ' The second name is the same as the first, so PrintValueLine uses
                                ' the single-symbol form with the default "0.##" format.
                                PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, PrintRightLineA, PrintLeftLineA, Linear.mm.Symbol, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index)

                            End If


                            ' Same rule as the line load above: an active point load above 0.001
                            ' kN on the right side, or on the left side in two-sided mode, shows
                            ' the point-load rows.
                            If (.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.PointLoad) And (Math.Abs(.LoadsS.Right.PointGdQd.Value(Pointload.kN)) > 0.001)) _
                               Or (Me._t2Support And (.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.PointLoad) And (Math.Abs(.LoadsS.Left.PointGdQd.Value(Pointload.kN)) > 0.001))) Then

                                Dim PrintLeftPoint As Double = .LoadsS.Left.PointGdQd.Value(Pointload.kN)
                                Dim PrintRightPoint As Double = .LoadsS.Right.PointGdQd.Value(Pointload.kN)
                                Dim PrintLeftPointA As Double = .LoadsS.Left.PointA.Value(Linear.mm)
                                Dim PrintRightPointA As Double = .LoadsS.Right.PointA.Value(Linear.mm)
                                Dim PrintLeftPointB As Double = .LoadsS.Left.PointB.Value(Linear.mm)
                                Dim PrintRightPointB As Double = .LoadsS.Right.PointB.Value(Linear.mm)

                                ' Zeroes the load, distance and width together, so an inactive
                                ' side prints three zero values rather than stale numbers.
                                If Not (.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.PointLoad) And (Math.Abs(.LoadsS.Right.PointGdQd.Value(Pointload.kN)) > 0.001)) Then
                                    PrintRightPoint = 0
                                    PrintRightPointA = 0
                                    PrintRightPointB = 0
                                End If

                                If Not (.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.PointLoad) And (Math.Abs(.LoadsS.Left.PointGdQd.Value(Pointload.kN)) > 0.001)) Then
                                    PrintLeftPoint = 0
                                    PrintLeftPointA = 0
                                    PrintLeftPointB = 0
                                End If

                                PrintValueLine(g, InputRessource.PointLoad, _varNameService.Items("HDBS.Loads.PointGd").Name, _varNameService.Items("HDBS.Loads.PointGd").Index, PrintRightPoint, PrintLeftPoint, Pointload.kN.Symbol, _varNameService.Items("HDBS.Loads.PointQd").Name, _varNameService.Items("HDBS.Loads.PointQd").Index)
                                PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.PointA").Name, _varNameService.Items("HDBS.Loads.PointA").Index, PrintRightPointA, PrintLeftPointA, Linear.mm.Symbol, _varNameService.Items("HDBS.Loads.PointA").Name, _varNameService.Items("HDBS.Loads.PointA").Index)
                                PrintValueLine(g, InputRessource.PointloadWidth, _varNameService.Items("HDBS.Loads.PointB").Name, _varNameService.Items("HDBS.Loads.PointB").Index, PrintRightPointB, PrintLeftPointB, Linear.mm.Symbol, _varNameService.Items("HDBS.Loads.PointB").Name, _varNameService.Items("HDBS.Loads.PointB").Index)

                            End If
                        Else
                            ' Soil pressure uses a fixed symbol tag and index instead of entries
                            ' from the variable-name service.
                            PrintValueLine(g, InputRessource.SoilPressure, "</sym/s/>", "0", .LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), .LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol)
                        End If
                    End If

                    ' Slab geometry is shared by both sides, so every value is passed twice.
                    PrintValueLine(g, InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index, .GeometryS.Slab.Beff.Value(Linear.mm), .GeometryS.Slab.Beff.Value(Linear.mm), Linear.mm.Symbol)
                    PrintValueLine(g, InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index, .GeometryS.Slab.H.Value(Linear.mm), .GeometryS.Slab.H.Value(Linear.mm), Linear.mm.Symbol)
                    PrintValueLine(g, InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index, .GeometryS.Slab.D.Value(Linear.mm), .GeometryS.Slab.D.Value(Linear.mm), Linear.mm.Symbol)

                    ' Co and Cu share one label and differ only in symbol. Both are read through
                    ' the IBaseSlab cast of the slab.
                    PrintValueLine(g, InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index, DirectCast(.GeometryS.Slab, Contracts.IBaseSlab).Co.Value(Linear.mm), DirectCast(.GeometryS.Slab, Contracts.IBaseSlab).Co.Value(Linear.mm), Linear.mm.Symbol)
                    PrintValueLine(g, InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index, DirectCast(.GeometryS.Slab, Contracts.IBaseSlab).Cu.Value(Linear.mm), DirectCast(.GeometryS.Slab, Contracts.IBaseSlab).Cu.Value(Linear.mm), Linear.mm.Symbol)

                    PrintValueLine(g, InputRessource.pressureField, _varNameService.Items("HDBS.Material.Alpha").Name, _varNameService.Items("HDBS.Material.Alpha").Index, .MaterialS.Alpha.Value(Degree.DEG), .MaterialS.Alpha.Value(Degree.DEG), Degree.DEG.Symbol)

                    PageFrame.OutTextRow(False)

                    PageFrame.OutTextRowf(g, B(InputRessource.Material))

                    ' In one-sided mode the right column gets an empty string, so only the first
                    ' value column is filled.
                    PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.Concrete}</TAB/{tabEquals + 4}/>{.MaterialS.Concrete}</TAB/{tabValue2}/>{IIf(Me._t2Support, .MaterialS.Concrete, "")} ")
                    PrintValueLine(g, InputRessource.Grainsize, _varNameService.Items("HDBS.Material.GrainSize").Name, _varNameService.Items("HDBS.Material.GrainSize").Index, .MaterialS.GrainSize.Value(Linear.mm), .MaterialS.GrainSize.Value(Linear.mm), Linear.mm.Symbol)
                    Dim DeformationPlastic As String = IIf(.MaterialS.BendingReinforcementPlasticDeformation, InputRessource.True_Description, InputRessource.False_Description)
                    PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.PlasticDeformationOfBbendingReinforcement}</TAB/{tabEquals + 4}/>{DeformationPlastic}</TAB/{tabValue2}/>{IIf(Me._t2Support, DeformationPlastic, "")} ")
                    If Not .MaterialS.BendingReinforcementPlasticDeformation Then
                        ' The moment ratio row appears only without plastic deformation. "0.##"
                        ' prints 0.666 as 0.67 and 0.8 as 0.8.
                        Me.PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.PermissibleReallyLoadRelation}</TAB/{tabVarName}/>{"m"}</BOT/{"sd"}/>/{"m"}</BOT/{"Rd"}/></TAB/{tabEquals}/>=  {.MaterialS.Md_MRd.ToString("0.##")} {""}")
                    End If
                    PrintValueLine(g, InputRessource.InclinationOfStrut, _varNameService.Items("HDBS.Material.Alpha").Name, _varNameService.Items("HDBS.Material.Alpha").Index, .MaterialS.Alpha.Value(Degree.DEG), .MaterialS.Alpha.Value(Degree.DEG), Degree.DEG.Symbol)

                    ' Results mit _t2Support
                    If Not .Results Is Nothing Then
                        ' Expects Results to be this code's result type. A different type fails
                        ' here, and the Catch below prints the message.
                        Dim r As SIA262_2013CalculationResultHDBS = .Results
                        ' Passing empty second name and index forces the single-symbol form, so
                        ' the explicit format applies.
                        PrintValueLine(g, InputRessource.concreteShearLimit, S("t"), "cd", r.Right.TauCd, r.Left.TauCd, Distributedload.N_mm2.Symbol, "", "", "0.00")
                        PrintValueLine(g, InputRessource.concreteCompressionStrength, "f", "cd", r.Right.fcd, r.Left.fcd, Distributedload.N_mm2.Symbol, "", "", "0.0")
                    End If

                End With

                .OutTextRow(False)

            End With




        Catch ex As Exception
            ' Any failure while printing inputs is written into the report as the exception
            ' message between empty rows. Rows printed before the failure stay on the page.
            With _PageFrame
                .OutTextRow(False)
                .OutTextRowf(g, ex.Message)
                .OutTextRow(False)
            End With
        End Try

    End Sub

    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        With PageFrame
            ' Without results nothing is printed, not even the section heading.
            If Not Pos.Results Is Nothing Then
                Dim positionHdbs As IPositionHDBS = Pos
                .OutTextRowf(g, B(InputRessource.Results))
                Dim resultRebar As SIA262_2013CalculationResultHDBS = Pos.Results
                ' The design shear force is omitted when the reinforcement was given as input.
                If Not positionHdbs.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    PrintValueLine(g, InputRessource.ShearForceDesign, "V", "d", resultRebar.Right.Vd, resultRebar.Left.Vd,
                                   locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.0")
                End If
                PrintValueLine(g, InputRessource.ShearCoefficientWithoutReinforcement, "k", "d", resultRebar.Right.kd, resultRebar.Left.kd, "", "", "", "0.000")
                PrintValueLine(g, InputRessource.ConcretePressureDiagonalCoefficient, "k", "c", resultRebar.Right.kc, resultRebar.Left.kc, "", "", "", "0.000")
                PrintValueLine(g, InputRessource.MaxGrainSizeCoefficient, "k", "g", resultRebar.Right.kg, resultRebar.Left.kg, "", "", "", "0.000")
                PrintValueLine(g, InputRessource.coefficient, S("e"), "v", resultRebar.Right.Epsilon_v, resultRebar.Left.Epsilon_v, "", "", "", "0.000")
                PrintValueLine(g, InputRessource.InnerLeverArm, "z", "", resultRebar.Right.z, resultRebar.Left.z,
                               locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")
                ' The required reinforcement row is also skipped for InputAswReq. That case prints
                ' the provided reinforcement further down instead.
                If Not positionHdbs.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    PrintValueLine(g, InputRessource.RequiredShearReinforcement, "a", "sw,req", resultRebar.Right.req_As_sw_m2, resultRebar.Left.req_As_sw_m2,
                               $"{locAppMeasureUnit.AsSurfaceUnit.Symbol}/m²", "", "", "0")
                End If
                PrintValueLine(g, InputRessource.RequiredMinimumOfShearReinforcement, "a", "sw,min", resultRebar.Right.min_As_sw_m2, resultRebar.Left.min_As_sw_m2,
                               $"{locAppMeasureUnit.AsSurfaceUnit.Symbol}/m²", "", "", "0")
                .OutTextRow(False)        'Zwischenraum

                .OutTextRowf(g, B(InputRessource.Resistance))

                PrintValueLine(g, InputRessource.maxShearResistanceWithoutReinforcement, "V", "Rd,c", resultRebar.Right.VRdc,
                            resultRebar.Left.VRdc, locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.0")
                PrintValueLine(g, InputRessource.maxShearResistanceWithReinforcement, "V", "Rd,s", resultRebar.Right.VRds, resultRebar.Left.VRds,
                                locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.0")
                PrintValueLine(g, InputRessource.maxShearResistanceReinforcement, "V", "Rd,c,max", resultRebar.Right.VRdc_max,
                                resultRebar.Left.VRdc_max, locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.0")
                ' The last row depends on the input type. InputVd prints an anchorage note,
                ' InputAswReq prints the provided reinforcement, and Calculation prints the
                ' tension flange reinforcement.
                If positionHdbs.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd Then
                    .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.AnchorageOfMainReinforcementHasToBeProofedSeperately}")
                ElseIf positionHdbs.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    PrintValueLine(g, InputRessource.AsWProvided, "a", "sw,prov", resultRebar.Right.a_sw_prov, resultRebar.Left.a_sw_prov,
                   $"{locAppMeasureUnit.AsSurfaceUnit.Symbol}/m²", "", "", "0")
                ElseIf positionHdbs.Common.ShearReinforcementInputType = EShearReinforcementInputType.Calculation Then
                    PrintValueLine(g, InputRessource.TensionFlangeShearReinforcement, "A", "s,Vd", resultRebar.Right.AsVd, resultRebar.Left.AsVd,
                   Surface.mm2.Symbol, "", "", "0")
                End If

                ' A non-zero ErrorID prints the failure notice between two rules and leaves the
                ' method. The footnote and the element list are then not printed.
                If resultRebar.ErrorID Then
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, InputRessource.ProofOfShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                ' Small-print footnote, using the same font swap as the header so the disposed
                ' font is never left on PageFrame.
                Using ThisFont = New Font(.Font.Name, 6.0F)
                    Dim fon = .Font
                    .Font = ThisFont
                    .OutTextRowf(g, T(InputRessource.TensionFlangeShearReinforcementAddon, tabIndent))
                    .Font = fon
                End Using
                .OutTextRow(False)

                .LineRow(g)

                ' The element list appears if the right side needs reinforcement, or the left side
                ' does in two-sided mode. Otherwise a single "not required" row is printed.
                If resultRebar.Right.IsReinforcementNessessary Or (Me._t2Support And resultRebar.Left.IsReinforcementNessessary) Then

                    ' Builds text such as " 3 x [A + B (ex = 100 mm; ey = 150 mm)]". The side
                    ' label is added only in two-sided mode, and the plus signs are where
                    ' SplitDescription may break the row.
                    Dim sumRight = $"{IIf(Me._t2Support, InputRessource.RightSide & ":", "")} {resultRebar.Right.SumElementsCount} x [{resultRebar.Right.SumElements} ({"ex"} = {resultRebar.Right.sa} {locAppMeasureUnit.MainLinearUnit.Symbol}; {"ey"} = {resultRebar.Right.sb} {locAppMeasureUnit.MainLinearUnit.Symbol})]"
                    Dim sumLeft = $"{IIf(Me._t2Support, InputRessource.LeftSide & ":", "")} {resultRebar.Left.SumElementsCount} x [{resultRebar.Left.SumElements} ({"ex"} = {resultRebar.Left.sa} {locAppMeasureUnit.MainLinearUnit.Symbol}; {"ey"} = {resultRebar.Left.sb} {locAppMeasureUnit.MainLinearUnit.Symbol})]"

                    .OutTextRowf(g, $"{B(InputRessource.ChoosenShearElements)}:", True)

                    ' The left side is listed only in two-sided mode, and it comes before the
                    ' right side.
                    If Me._t2Support Then

                        Dim liste = SplitDescription(g, sumLeft)

                        For Each Item As String In liste
                            .OutTextRowf(g, B(Item))
                        Next

                        If resultRebar.Left.IsShearReinforcementRequiredOutsideOfTheArea Then .OutTextMultiRowf(g, InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)

                    End If

                    Dim liste2 = SplitDescription(g, sumRight)

                    For Each Item As String In liste2
                        .OutTextRowf(g, B(Item))
                    Next

                    ' Adds a warning after the right-side elements when reinforcement is needed
                    ' outside the element area.
                    If resultRebar.Right.IsShearReinforcementRequiredOutsideOfTheArea Then .OutTextMultiRowf(g, InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)

                Else
                    PageFrame.OutTextRowf(g, InputRessource.shearReinforcementNotRequired)
                End If

                .LineRow(g)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Greedy wrap at '+'. Each item joins the current row unless the row plus " + " plus the item
    ''' would be wider than the client area. In that case the row is closed with a trailing " + "
    ''' and the item starts a new row. For " 3 x [A ", " B ", " C (…)]", where C does not fit, this
    ''' gives "3 x [A + B + " and then "C (…)]".
    ''' </summary>
    Private Function SplitDescription(g As Graphics, description As String) As List(Of String)
        Dim items = description.Split("+"c)
        Dim lines As New List(Of String)
        Dim line = ""
        For Each item In items
            ' Measured with PageFrame's current font, so the caller must set the font it will
            ' print with before calling.
            If g.MeasureString(line & " + " & item, PageFrame.Font).Width > PageFrame.ClientBound.Width Then
                lines.Add(line & " + ")
                line = item.Trim
            Else
                If line.Length > 0 Then
                    line = line & " + " & item.Trim
                Else
                    line += item.Trim
                End If
            End If
            ' The last item flushes the row being built. Without this, the final row would never
            ' be added to the list.
            If Array.IndexOf(items, item) = items.Count - 1 Then
                lines.Add(line)
            End If
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Callers pass the right value before the left value. In two-sided mode the left value is
    ''' printed at tabEquals and the right value at tabValue2. In one-sided mode only rightValue is
    ''' printed.
    ''' </summary>
    Private Sub PrintValueLine(g As Graphics, description As String, varName As String, varIndex As String, rightValue As Double, leftValue As Double, unit As String, Optional varName2 As String = "", Optional varIndex2 As String = "", Optional format As String = "0.##")

        If Me._t2Support Then
            ' The combined form "name+name2" is used only when both second-symbol arguments are
            ' non-empty and the names differ. In this form the values use plain ToString, so the
            ' format argument does not apply.
            If (varName2 <> "" AndAlso varIndex2 <> "") And (varName <> varName2) Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {leftValue.ToString} {unit}</TAB/{tabValue2}/>{rightValue.ToString} {unit}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {leftValue.ToString(format)} {unit}</TAB/{tabValue2}/>{rightValue.ToString(format)} {unit}")
            End If
        Else
            If (varName2 <> "" AndAlso varIndex2 <> "") And (varName <> varName2) Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {rightValue.ToString} {unit}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {rightValue.ToString(format)} {unit}")
            End If
        End If

    End Sub

End Class
