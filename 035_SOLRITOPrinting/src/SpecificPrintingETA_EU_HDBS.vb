' Prints the header, input and calculation sections of a slab shear-reinforcement report, each
' quantity as a label, symbol and value row, in one column or, for intermediate supports, in left
' and right columns. PrintHeader sets the state the other members read (_varNameService,
' _t2Support, _perBeff and the tab stops), so it has to run before PrintInput and
' PrintCalculation. Inputs come from Pos's geometry, material and load data. Computed values come
' from Pos.Results cast to EC2CalculationResultHDBS, and rows that need results are skipped while
' it is Nothing. Rows go through PrintValueLine or PrintValueLineExt, which take the right side's
' value before the left's.
Imports System.Reflection
Imports System.Drawing
Imports System.Drawing.Graphics
Imports SOLRITO.Results
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports ASFrame.Extensions
Imports SOLRITO.Printing.My.Resources

<HdbSpecificPrinting(0, "101", "ETA", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingETA_EU_HDBS
    Inherits SpecificPrintingEC2_HDBS

    ''' <summary>
    ''' Holds a slash followed by the effective-slab-width variable text, built in PrintHeader and
    ''' appended to force unit symbols so that per-width results carry that width in their unit. It
    ''' stays empty until a header has printed, and until then those units print without the suffix.
    ''' </summary>
    Protected _perBeff As String = ""

    ''' <summary>
    ''' Prints the title and version block in reduced fonts. It also recomputes the shared layout
    ''' state for the current support type and page width.
    ''' </summary>
    Public Overrides Sub PrintHeader(g As Graphics, Page As Integer)
        ' Fetched here and reused by PrintInput, PrintCalculation and getZFormula, which read
        ' _varNameService without fetching it themselves.
        _varNameService = ServiceContainer.GetService(Of IVarNameService)

        ' Set on every header from the support type: intermediate supports print both sides.
        ' Every two-column branch below depends on this flag being True by the time it runs.
        _t2Support = (Pos.Common.SupportType = SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports)
        ' Rebuilt on every header so it follows the current variable-name entry for the effective
        ' width.
        Me._perBeff = $"/{Me.V(_varNameService.Items("HDBS.Slab.Beff").Name,
                              _varNameService.Items("HDBS.Slab.Beff").Index)}"

        ' A narrow client area shifts all three tab stops left by the amount its width falls short
        ' of 111 (163 - 52). Example: width 100 gives maxX 63 and addColSpace 11, so the
        ' single-column stops become 119, 129 and 154. Any width of 111 or more leaves them
        ' unshifted.
        Dim minX As Double = 52
        Dim maxX As Double = 163 - _PageFrame.ClientBound.Width
        Dim addColSpace = Math.Max(0, maxX - minX)

        ' The two-column stops sit 25 further left than the single-column ones to leave room for
        ' the second value column, which PrintValueLine places at tabValue2, 25 past tabEquals.
        If Not _t2Support Then
            tabVarName = 130 - addColSpace
            tabEquals = 140 - addColSpace
            tabValue2 = 165 - addColSpace
        Else
            tabVarName = 105 - addColSpace
            tabEquals = 115 - addColSpace
            tabValue2 = 140 - addColSpace
        End If

        DesignCode = DesignCodeService.Code
        ' The version text is the Description of the entry assembly's
        ' AssemblyDescriptionAttribute. The (0) index throws if that attribute is not present.
        Dim Version As String = CType(Assembly.GetEntryAssembly.GetCustomAttributes(GetType(
                                    AssemblyDescriptionAttribute), False)(0), AssemblyDescriptionAttribute).Description

        With _PageFrame
            Dim sHeader As String = $"{HeaderRessource.ShearReinforcementForSlabs} {HeaderRessource.AccordingToCalculationBase} {My.Resources.HeaderRessource.EC2NormString}"
            ' Title rows print at 8.5 points (12 - 3.5). The previous font is put back inside the
            ' Using block, before newFont is disposed, so the frame does not keep a disposed font
            ' for later rows.
            Using newFont As New Font(.Font.Name, 12 - 3.5)
                Dim OldFont As Font = .Font
                .Font = newFont
                .OutTextMultiRowf(g, $"{HeaderRessource.DalnonoLanladex} - {sHeader}")
                .OutTextRowf(g, $"{HeaderRessource.DalnonoLanladex} {HeaderRessource.CalculationProgramm} {"HDB"}, {HeaderRessource.Version} {Version}")
                .Font = OldFont
            End Using
            .OutTextRow(False)
            ' The applicability note prints at 6 points (10 - 4), with the same swap and restore.
            Using newFont As New Font(.Font.Name, 10 - 4)
                Dim OldFont As Font = .Font
                .Font = newFont
                .OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
                .Font = OldFont
            End Using
            .OutTextRow(False)
        End With
    End Sub

    ''' <summary>
    ''' Prints geometry, materials and loads. Which load rows appear depends on the shear
    ''' reinforcement input type: a required reinforcement, a design shear force, or otherwise a
    ''' shear force plus the slab's area, line or soil loads.
    ''' </summary>
    Public Overrides Sub PrintInput(g As Graphics, Page As Integer)

        ' The two flags cannot both be True because they compare the same enum value against
        ' different members. When neither holds, the last load branch runs.
        Dim bShearRequired As Boolean = Pos.Common.ShearReinforcementInputType = SOLRITO.Contracts.HDBS.EShearReinforcementInputType.InputAswReq
        Dim _bShearForce As Boolean = (Pos.Common.ShearReinforcementInputType = SOLRITO.Contracts.HDBS.EShearReinforcementInputType.InputVd)

        ' Any exception in the input section ends it with a blank row and the exception's
        ' message. The report then continues with the input section cut short.
        Try

            With _PageFrame
                ' Left and right column captions print only in the two-column layout.
                If _t2Support Then .OutTextRowf(g, $"</TAB/{tabEquals}/>   {B(InputRessource.LeftSide)}</TAB/{tabValue2}/>{B(InputRessource.RightSide)}")

                .OutTextRowf(g, B(InputRessource.GeometryAndMaterial))

                ' Geometry is shared by both sides, so the same converted value is passed for
                ' right and left and appears in both columns when _t2Support is set.
                PrintValueLine(g, InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index,
                               Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                PrintValueLine(g, InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index,
                               Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                PrintValueLine(g, InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index,
                               Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                ' When the Cu entry's name and index are non-empty and its name differs from the
                ' Co name, the label shows both symbols joined by '+', with only the Co value.
                ' Otherwise only the Co symbol shows. The unlabelled row after it supplies the Cu
                ' value.
                PrintValueLine(g, InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index,
                               Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, varName2:=_varNameService.Items("HDBS.Slab.Cu").Name, varIndex2:=_varNameService.Items("HDBS.Slab.Cu").Index)

                PrintValueLine(g, "", _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index,
                               Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                PrintValueLine(g, InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index,
                               Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                ' With results available, the lever arm shown is each side's computed z, and the
                ' left value is 0 for one-sided supports, where it is not printed anyway. A
                ' Results object of another type makes CType throw, and the Catch below ends the
                ' section with that message.
                If Pos.Results IsNot Nothing Then
                    Dim Result = CType(Pos.Results, SOLRITO.Results.EC2CalculationResultHDBS)
                    PrintValueLine(g, $"{InputRessource.InnerLeverArm} {Me.getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index,
                               Result.Right.z, CDbl(IIf(_t2Support, Result.Left.z, 0)), locAppMeasureUnit.MainLinearUnit.Symbol)
                Else
                    PrintValueLine(g, $"{InputRessource.InnerLeverArm} {Me.getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index,
                               Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                End If


                ' The concrete grade comes from the material data and the steel grade is the
                ' literal B500. The right-hand column repeats the pair only for intermediate
                ' supports.
                .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ConcreteAndReinforcementSteel}</TAB/{tabEquals}/>{$"{Pos.MaterialS.Concrete} / {"B500"}"}</TAB/{tabValue2}/>{IIf(_t2Support, $"{Pos.MaterialS.Concrete} / {"B500"}", "")} ")

                ' Both second-name arguments are empty, so the single-symbol row is used and the
                ' percentage goes through '0.##'. For example, 1.256 prints as 1.26 and 2 prints
                ' as 2.
                PrintValueLine(g, InputRessource.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name, _varNameService.Items("HDBS.Material.RhoL").Index,
                               Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%", varName2:="", varIndex2:="", format:="0.##")

                .OutTextRow(False)

                .OutTextRowf(g, B(InputRessource.Effects))

                ' A required-reinforcement input and a shear-force input both print the area
                ' length after their main value. Only the remaining case prints the slab loads.
                If bShearRequired Then
                    PrintValueLine(g, InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name,
                    _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index, Pos.LoadsS.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit),
                    Pos.LoadsS.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m²")

                    PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
                    Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                ElseIf _bShearForce Then
                    PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
                    Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)

                    PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
                    Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                Else
                    PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
                    Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)

                    ' Cast-in-situ slabs print area and line loads. Any other slab type prints soil
                    ' pressure, read from the same DistributedGdQd field.
                    If Pos.GeometryS.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.CastInSituSlab Then
                        PrintValueLine(g, InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index,
                        Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, varName2:=_varNameService.Items("HDBS.Loads.DistributedQd").Name, varIndex2:=_varNameService.Items("HDBS.Loads.DistributedQd").Index)

                        ' Line-load rows appear when the right side, or in the two-column layout
                        ' the left side, uses the LineLoad option with a load whose magnitude
                        ' exceeds 0.001 kN/m. Loads at or below that tolerance count as no line
                        ' load.
                        If (Pos.LoadsS.Right.LoadOption = SOLRITO.Contracts.ELoadOption.LineLoad AndAlso
                        Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > Math.Pow(10, -3)) OrElse
                            (_t2Support AndAlso Pos.LoadsS.Left.LoadOption = SOLRITO.Contracts.ELoadOption.LineLoad AndAlso
                         Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > Math.Pow(10, -3)) Then
                            Dim LeftLineGdQd = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                            Dim RightLineGdQd = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                            Dim LeftLineA = Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim RightLineA = Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)

                            ' A side that fails the same test is zeroed in both load and distance,
                            ' so a mixed case prints 0 in that column. Example: the right side has
                            ' a 5 kN/m line load at 0.3 and the left side has only an area load,
                            ' so the left column shows 0 and 0.
                            If Pos.LoadsS.Right.LoadOption <> SOLRITO.Contracts.ELoadOption.LineLoad OrElse Not Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > Math.Pow(10, -3) Then
                                RightLineGdQd = 0
                                RightLineA = 0
                            End If
                            If Pos.LoadsS.Left.LoadOption <> SOLRITO.Contracts.ELoadOption.LineLoad OrElse Not Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > Math.Pow(10, -3) Then
                                LeftLineGdQd = 0
                                LeftLineA = 0
                            End If
                            PrintValueLine(g, InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index,
                            RightLineGdQd, LeftLineGdQd, Lineload.kN_m.Symbol, varName2:=_varNameService.Items("HDBS.Loads.LineQd").Name, varIndex2:=_varNameService.Items("HDBS.Loads.LineQd").Index)

                            ' Name and second name are the same LineA entry, so PrintValueLine
                            ' takes its single-symbol branch and formats with '0.##'.
                            PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index,
                            RightLineA, LeftLineA, locAppMeasureUnit.MainLinearUnit.Symbol, varName2:=_varNameService.Items("HDBS.Loads.LineA").Name, varIndex2:=_varNameService.Items("HDBS.Loads.LineA").Index)
                        End If


                        If Pos.Results IsNot Nothing Then
                            Dim Result = CType(Pos.Results, EC2CalculationResultHDBS)
                            If (Pos.Common.ShearReinforcementInputType <> SOLRITO.Contracts.HDBS.EShearReinforcementInputType.InputAswReq) Then
                                ' The edge shear force is per unit slab width, hence the _perBeff
                                ' suffix. The maximum shear force row carries the plain point-load
                                ' unit.
                                PrintValueLine(g, InputRessource.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", Result.Right.VEdc, Result.Left.VEdc, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff)
                                PrintValueLine(g, InputRessource.ShearForceDesignAtCutout, "V", "Ed,max", Result.Right.VEdmax, Result.Left.VEdmax, locAppMeasureUnit.PointloadUnit.Symbol)
                            End If
                        End If
                    Else
                        ' The soil pressure symbol comes from the Sigma0 entry, but the values are
                        ' the DistributedGdQd loads of each side.
                        PrintValueLine(g, InputRessource.SoilPressure, _varNameService.Items("StaticLoad.Sigma0").Name, _varNameService.Items("StaticLoad.Sigma0").Index,
                        Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol)

                    End If
                End If

                .OutTextRow(False)

            End With

        Catch ex As Exception
            _PageFrame.OutTextRow(False)
            _PageFrame.OutTextRow(g, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the resistances and, when reinforcement is needed, the shear reinforcement design. If
    ''' no side needs reinforcement, the method prints a notice and returns early. When Results is
    ''' Nothing, only headings, blank rows and rule lines are printed.
    ''' </summary>
    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        With _PageFrame

            .OutTextRowf(g, B(InputRessource.Resistances))
            If Pos.Results IsNot Nothing Then
                Dim Result = CType(Pos.Results, EC2CalculationResultHDBS)

                ' Numeric constants such as 0.15 are interpolation holes, so they print with the
                ' current culture's decimal separator, for instance 0,15 under a comma culture.
                ' The row's values are the computed coefficients of each side.
                PrintValueLine(g, $"{V("C", "Rd,c")} = {0.15} / {V(S("g"), "c")}", "", "",
            Result.Right.CRdc, Result.Left.CRdc, "")

                ' Label only: the k values come from the results. Reading the printed formula, d =
                ' 200 gives 1 + √1 = 2 and d = 300 gives about 1.82, and the min caps k at 2.
                PrintValueLine(g, $"{"k"} = min(1 + √(200/{V(_varNameService.Items("HDBS.Slab.D").Name,
                              _varNameService.Items("HDBS.Slab.D").Index)});2)", "", "",
            Result.Right.k, Result.Left.k, "")

                PrintValueLine(g, $"{V("V", "Rd,c")} = {V("C", "Rd,c")}{Dot}{"k"}{Dot}({V("ρ", "l")}{Dot}{V("f", "ck")}){T("1/3")}{Dot}{V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)}", "", "",
            Result.Right.VRdc, Result.Left.VRdc, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff)

                ' The utilization is computed here as Double division, so a zero VRd,c yields
                ' infinity or NaN instead of raising an exception. The result prints through the
                ' '0.##' format.
                PrintValueLine(g, $"{V("V", "Ed,c")} / {V("V", "Rd,c")}", "", "",
            Result.Right.VEdc / Result.Right.VRdc, Result.Left.VEdc / Result.Left.VRdc, "")

                ' Reinforcement counts as needed if the right side requires it, or if the left
                ' side does while two columns are shown. A one-sided support ignores the left
                ' flag.
                If Result.Right.IsReinforcementNessessary = True Or (_t2Support And Result.Left.IsReinforcementNessessary = True) Then
                    PrintValueLine(g, _varNameService.Items("HDBS.Material.CotTheta").Name, "", "", Result.Right.cotTheta, Result.Left.cotTheta, "")

                    ' Label only: reading the printed formula, fck = 30 gives 0.6 · (1 - 0.12) =
                    ' 0.528. The printed value is the result's V1.
                    PrintValueLine(g, $"{V(S("n"), "1")} = {0.6}{Dot} ({1}-{V("f", "ck")} / {250})", "", "",
                                   Result.Right.V1, Result.Left.V1, "")

                    PrintValueLine(g, $"{V("V", "Rd,max")} = {V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index)}{Dot}{V(S("a"), "cw")}{Dot}{V("b", "w")}{Dot}{V(S("n"), "1")}{Dot}{V("f", "cd")} / ({_varNameService.Items("HDBS.Material.CotTheta").Name} + {"tan θ"})", "", "",
                                   Result.Right.VRdc_max, Result.Left.VRdc_max, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff)

                    ' Ratio of the maximum design shear force to VRd,max for each side, computed
                    ' here under the same Double division rules as the VRd,c ratio.
                    PrintValueLine(g, $"{V(_varNameService.Items("DynamicLoads.VEdMax").Name, _varNameService.Items("DynamicLoads.VEdMax").Index)} / {V("V", "Rd, Max")}", "", "",
                           Result.Right.VEdmax / Result.Right.VRdc_max, Result.Left.VEdmax / Result.Left.VRdc_max, "")
                Else
                    ' With no reinforcement needed, the notice sits between two rule lines and
                    ' Return leaves the method. The reinforcement block, the chosen type and the
                    ' provided reinforcement rows are then not printed.
                    .OutTextRow(False)
                    .LineRow(g)
                    PageFrame.OutTextRowf(g, InputRessource.shearReinforcementNotRequired)
                    .LineRow(g)
                    Return
                End If
            End If

            ' Reached when reinforcement is required or when Results is Nothing. In the latter
            ' case the Reinforcement heading prints with no rows beneath it.
            .OutTextRow(False)
            .OutTextRowf(g, B(InputRessource.Reinforcement))
            If Pos.Results IsNot Nothing Then
                Dim Result = CType(Pos.Results, EC2CalculationResultHDBS)

                PrintValueLine(g, $"{V(_varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name,
                              _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index)} = {V("V", "Ed,c")} / ({V(_varNameService.Items("HDBS.Slab.Z").Name,
                              _varNameService.Items("HDBS.Slab.Z").Index)}{Dot}{V("f", "yd")}{_varNameService.Items("HDBS.Material.CotTheta").Name})", "", "",
                               Result.Right.a_sw_req, Result.Left.a_sw_req, locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m²")

                ' Anchor spacings use PrintValueLineExt, so a side whose spacing is zero or
                ' negative shows '-' without a unit instead of a number.
                PrintValueLineExt(g, $"{V(_varNameService.Items("HDBS.AnchorConfig.Sa").Name,
                                   _varNameService.Items("HDBS.AnchorConfig.Sa").Index)}", "", "", Result.Right.sa, Result.Left.sa, locAppMeasureUnit.MainLinearUnit.Symbol)

                PrintValueLineExt(g, $"{V(_varNameService.Items("HDBS.AnchorConfig.Sb").Name,
                                   _varNameService.Items("HDBS.AnchorConfig.Sb").Index)}", "", "", Result.Right.sb, Result.Left.sb, locAppMeasureUnit.MainLinearUnit.Symbol)

            End If

            .OutTextRow(False)
            .LineRow(g)

            If Pos.Results IsNot Nothing Then
                Dim Result = CType(Pos.Results, EC2CalculationResultHDBS)
                ' Builds the chosen type line for each side from the element count and element
                ' list, for example '3 x [A + B]'. The side name is added only in the two-column
                ' layout, and SplitDescription breaks the line at '+' signs to fit the page width.
                Dim Description_re As String = $"{InputRessource.TypeChosen} {IIf(_t2Support, InputRessource.RightSide, "")}: {Result.Right.SumElementsCount} x [{Result.Right.SumElements}]"
                Dim listDescriptions_re As List(Of String) = SplitDescription(g, Description_re)

                For Each SingleDescription_re In listDescriptions_re
                    .OutTextRowf(g, B(SingleDescription_re))
                Next

                ' The left chosen type prints after the right one, and only for intermediate
                ' supports.
                If _t2Support = True Then
                    Dim Description As String = $"{InputRessource.TypeChosen} {IIf(_t2Support, InputRessource.LeftSide, "")}: {Result.Left.SumElementsCount} x [{Result.Left.SumElements}]"
                    Dim listDescriptions As List(Of String) = SplitDescription(g, Description)

                    For Each SingleDescription In listDescriptions
                        .OutTextRowf(g, B(SingleDescription))
                    Next
                End If

            End If

            .LineRow(g)

            If Pos.Results IsNot Nothing Then
                Dim Result = CType(Pos.Results, EC2CalculationResultHDBS)

                ' Provided reinforcement for each side, followed by the ratio of required to
                ' provided. A ratio above 1 means less is provided than required.
                PrintValueLine(g, $"{V("a", "sw,prov")}", "", "",
            Result.Right.a_sw_prov, Result.Left.a_sw_prov, locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m²")

                PrintValueLine(g, $"{V(_varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name,
                                   _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index)} / {V("a", "sw,prov")}", "", "",
                       Result.Right.a_sw_req / Result.Right.a_sw_prov, Result.Left.a_sw_req / Result.Left.a_sw_prov, "")

                ' VRd,s carries the per-width suffix like VRd,c, and the next row divides VEd,c by
                ' it with the same Double division.
                PrintValueLine(g, $"{V("V", "Rd,s")} = {V("a", "sw,prov")}{Dot}{V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index)}{Dot}{V("f", "yd")}{_varNameService.Items("HDBS.Material.CotTheta").Name}", "", "",
            Result.Right.VRds, Result.Left.VRds, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff)


                PrintValueLine(g, $"{V("V", "Ed,c")} / {V("V", "Rd,s")}", "", "",
            Result.Right.VEdc / Result.Right.VRds, Result.Left.VEdc / Result.Left.VRds, "")

                .OutTextRow(False)

                .OutTextMultiRowf(g, InputRessource.AdditionalRequiredShearReinforcementDueToShearForce)

                ' Additional tension reinforcement from the shear force, per slab width. Its label
                ' tags the cot θ symbol with HDB-S and shows 0.5 as a culture-formatted constant.
                PrintValueLine(g, $"{V("A", "s,td")} = {0.5}{Dot}{V(_varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index)}{Dot}{V(_varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S")} / {V("f", "sd")}", "", "",
        Result.Right.AsVd, Result.Left.AsVd, locAppMeasureUnit.AsSurfaceUnit.Symbol & _perBeff)

                ' The end-anchorage note prints at 6 points, indented to tabIndent, with the font
                ' restored before disposal as in the header.
                Using newFont As New Font(.Font.Name, 10 - 4)
                    Dim OldFont As Font = .Font
                    .Font = newFont
                    .OutTextRowf(g, T(InputRessource.EndAnchorageProofOfBendTensileReinforcement, tabIndent))
                    .Font = OldFont
                End Using
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes one row: the description at tabIndent, the symbol at tabVarName, then '=' and the
    ''' value at tabEquals. In the two-column layout the left value goes at tabEquals and the right
    ''' at tabValue2. In the one-column layout only rightValue is printed and leftValue is ignored.
    ''' </summary>
    Protected Overrides Sub PrintValueLine(g As Graphics, description As String, varName As String, varIndex As String,
                                  rightValue As Double, leftValue As Double, unit As String,
                                  Optional varName2 As String = "", Optional varIndex2 As String = "",
                                  Optional format As String = "0.##")
        If _t2Support Then
            ' The combined symbol form is used only when a second name and index are both given
            ' and the second name differs from the first, so passing the same name twice falls
            ' back to the single symbol. Its values use plain ToString without format, so 1.23456
            ' prints in full.
            If ((varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2) Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {leftValue.ToString} {unit}</TAB/{tabValue2}/>{rightValue.ToString} {unit}")
            Else
                ' The single-symbol form rounds with format: with '0.##', 12.3456 prints as 12.35
                ' and 7 prints as 7.
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {leftValue.ToString(format)} {unit}</TAB/{tabValue2}/>{rightValue.ToString(format)} {unit}")
            End If
        Else
            ' One-column counterparts of the two forms above, printing only rightValue.
            If ((varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2) Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {rightValue.ToString} {unit}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {rightValue.ToString(format)} {unit}")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same layout and branch rules as PrintValueLine, but any value that is not
    ''' greater than zero prints as '-' with no unit. It is declared Shadows, so a call through a
    ''' reference typed as the base class reaches the base member instead of this one.
    ''' </summary>
    Protected Shadows Sub PrintValueLineExt(g As Graphics, description As String, varName As String, varIndex As String,
                              rightValue As Double, leftValue As Double, unit As String,
                              Optional varName2 As String = "", Optional varIndex2 As String = "",
                              Optional format As String = "0.##")
        If _t2Support Then
            If ((varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2) Then
                ' Each side is tested on its own: right 250 and left 0 give '-' in the left column
                ' and '250' with its unit in the right column. NaN also fails the > 0 test and
                ' prints '-'. IIf evaluates both branches, so ToString runs either way.
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {IIf(leftValue > 0, leftValue.ToString, "-")} {IIf(leftValue > 0, unit, "")}</TAB/{tabValue2}/>{IIf(rightValue > 0, rightValue.ToString, "-")} {IIf(rightValue > 0, unit, "")}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {IIf(leftValue > 0, leftValue.ToString(format), "-")} {IIf(leftValue > 0, unit, "")}</TAB/{tabValue2}/>{IIf(rightValue > 0, rightValue.ToString(format), "-")} {IIf(rightValue > 0, unit, "")}")
            End If
        Else
            If ((varName2 <> "" AndAlso varIndex2 <> "") And varName <> varName2) Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {IIf(rightValue > 0, rightValue.ToString, "-")} {IIf(rightValue > 0, unit, "")}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {IIf(rightValue > 0, rightValue.ToString(format), "-")} {IIf(rightValue > 0, unit, "")}")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends " = 0.9 d" to the lever-arm label only for the blanket lever arm (DMinus10).
    ''' Otherwise the label stays plain text.
    ''' </summary>
    Protected Overridable Function getZFormula() As String
        If Not Pos.GeometryS.Slab.InputOptions = SOLRITO.Contracts.ESlabInputOption.DMinus10 Then
            Return String.Empty
        Else
            Return $" = {0.9} {V(_varNameService.Items("HDBS.Slab.D").Name,
                              _varNameService.Items("HDBS.Slab.D").Index)}"
        End If
    End Function

    ''' <summary>
    ''' Splits a description at each '+' and regroups the pieces greedily, rejoined with ' + ', into
    ''' lines whose measured width stays within the page client width. Example: 'T: 2 x [A + B + C]'
    ''' stays on one line if it fits. If adding C makes the line too wide, it becomes 'T: 2 x [A + B
    ''' + ' and 'C]'.
    ''' </summary>
    Private Function SplitDescription(g As Graphics, description As String) As List(Of String)
        Dim SplittedInput As String() = description.Split("+")
        Dim ListOfDescriptions As List(Of String) = New List(Of String)

        Dim lastValue As String = ""

        For Each singleString In SplittedInput
            ' The test measures the line as it would be after appending the piece, using the
            ' frame's current font. When that is too wide, the accumulated text is emitted with a
            ' trailing ' + ' and the piece starts the next line.
            If g.MeasureString(lastValue & " + " & singleString, PageFrame.Font).Width > PageFrame.ClientBound.Width Then
                ListOfDescriptions.Add(lastValue & " + ")
                lastValue = singleString.Trim
            Else
                ' The first piece of a line is taken without a leading separator.
                If lastValue.Length > 0 Then
                    lastValue = lastValue & " + " & singleString.Trim
                Else
                    lastValue = lastValue & singleString.Trim
                End If
            End If

            ' Array.IndexOf returns the first position of the piece's text. When that is the last
            ' index, the remaining accumulated text is added as the closing line.
            If Array.IndexOf(SplittedInput, singleString) = SplittedInput.Count - 1 Then
                ListOfDescriptions.Add(lastValue)
            End If
        Next

        Return ListOfDescriptions

    End Function

End Class
