' Prints the HDB-S shear reinforcement report for slabs under the EC2 design codes, drawing
' header, input and calculation sections onto a Graphics page through the inherited page frame.
' PrintHeader sets the shared state the other two sections read: it fetches the variable-name
' service, decides from the support type whether rows carry two value columns (left and right of
' an intermediate support), and moves the tab stops to fit the page width. Input values come from
' Pos, and calculated values from Pos.Results cast to EC2CalculationResultHDBS when results exist.
' Value rows are written as tab-markup strings by PrintValueLine or PrintValueLineExt, and
' SplitDescription wraps long element lists at "+" signs to the page width.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Common
Imports SellaVia.Extensions
Imports SellaVia.Measurement
Imports SOLRITO.Results
Imports SOLRITO.Printing.My.Resources

<HdbSpecificPrinting(0, "101", "EC2FRA, EC2D, EC2ITA, EC2A, EC2SWE", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingEC2_HDBS
    Inherits SpecificPrintingDefault

    ''' <summary>
    ''' Tab stops in page-frame units, written into row markup as "&lt;/TAB/x/&gt;". tabIndent keeps
    ''' its value, while the other three are overwritten by PrintHeader for each header printed.
    ''' </summary>
    Protected tabIndent As Double = 5
    Protected tabVarName As Double = 100
    Protected tabEquals As Double = 110
    Protected tabValue2 As Double = 135

    ''' <summary>
    ''' Stays Nothing until PrintHeader runs. Until then, PrintInput fails on its first name lookup,
    ''' and its catch block prints the exception message instead of the rows.
    ''' </summary>
    Protected _varNameService As IVarNameService = Nothing
    ''' <summary>
    ''' True selects two value columns, left then right. False prints only the right-side value. The
    ''' initial True holds until PrintHeader sets the value from the support type.
    ''' </summary>
    Protected _t2Support As Boolean = True

    Public Overrides Sub PrintHeader(g As Graphics, Page As Integer)
        ' The fields assigned in this method (service, column mode, tab stops) are read later by
        ' PrintInput, PrintCalculation and the row printers, so this section has to be printed
        ' before them.
        _varNameService = Me.ServiceContainer.GetService(Of IVarNameService)
        ' Adjust Tab
        _t2Support = (Pos.Common.SupportType = ESupportType.IntermediatesSupports)
        ' Shifts the tab stops left by the amount the client width falls short of 163, capped at
        ' 15, or right when the page is wider. Width 160 gives tabMove 3, so with two columns
        ' tabVarName = 105 - 3 = 102. Width 140 hits the cap: 105 - 15 = 90. Width 170 gives -7:
        ' 105 + 7 = 112.
        Dim tabMove As Double = Math.Min(15, 163 - _PageFrame.ClientBound.Width)

        ' Single-column reports start their name, equals and value columns 25 units further right,
        ' since no second value column needs room.
        tabVarName = If(_t2Support, 105, 130) - tabMove
        tabEquals = If(_t2Support, 115, 140) - tabMove
        tabValue2 = If(_t2Support, 140, 165) - tabMove

        ' Program-Information
        DesignCode = DesignCodeService.Code
        Dim appType As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        ' The version text shown in the header is the description attribute of the entry assembly,
        ' not of this printing assembly.
        Dim attributes As Object() = appType.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)

        Dim strBaseRessource As String = CType(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description
        With _PageFrame
            Dim strApproval As String = DesignCode.Approval

            ' An empty approval text from the design code is replaced by a generated line. EC2D
            ' cites its own calculation base, and every other code cites EN 1992-1-1.
            If String.Equals(strApproval, String.Empty) Then
                If Pos.Common.DesignCode = "EC2D" Then
                    strApproval = $"{HeaderRessource.ShearReinforcementForSlabs} {HeaderRessource.AccordingToCalculationBase} {HeaderRessource.ReportDHeggerRoeser}"
                Else
                    strApproval = $"{HeaderRessource.ShearReinforcementForSlabs} {HeaderRessource.AccordingToCalculationBase} EN 1992-1-1"
                End If
            End If

            ' Switches the frame font to 8.5 for the two title rows and restores the previous font
            ' before the Using block disposes the temporary one. Restoring it later would leave
            ' the frame holding a disposed font.
            Using f As New Font(.Font.Name, 8.5)
                Dim tmpFont As Font = .Font
                .Font = f
                .OutTextMultiRowf(g, $"DALNONO - {strApproval}")
                .OutTextRowf(g, $"{HeaderRessource.DalnonoLanladex} {HeaderRessource.CalculationProgramm} HDB, {HeaderRessource.Version} {strBaseRessource}")
                .Font = tmpFont
            End Using
            .OutTextRow(False)
            ' The "{0}" argument passes the resource text through a plain placeholder, so the text
            ' is printed as-is.
            .OutTextMultiRowf(g, HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
            .OutTextRow(False)
        End With
    End Sub

    Public Overrides Sub PrintInput(g As Graphics, Page As Integer)
        ' Any exception ends the input section where it occurs, with a blank row and the
        ' exception's message. Rows already written stay on the page.
        Try
            With Me._PageFrame
                If _t2Support Then
                    ' The column headings line up with the value columns PrintValueLine writes:
                    ' left side at tabEquals, right side at tabValue2.
                    .OutTextRowf(g, $"</TAB/{tabEquals}/>   {B(InputRessource.LeftSide)}</TAB/{tabValue2}/>{B(InputRessource.RightSide)}")
                End If
                .OutTextRowf(g, B(InputRessource.InputValues))
                Dim hdbsPosition As IPositionHDBS = Me.Pos
                ' Exactly one of these flags is true for the InputAswReq and InputVd input types.
                ' Both are false for any other type, which leads to the load rows further down.
                Dim isBottomLayer As Boolean = hdbsPosition.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq
                Dim isTopLayer As Boolean = hdbsPosition.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd
                ' auflager setzen
                Select Case Pos.Common.SupportType
                    Case ESupportType.EndSupport
                        ' An end support has a single calculation support depth, t/3. It is
                        ' written four units past the equals tab so it lines up with values
                        ' printed after "=  ".
                        .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ComputationSupportDepth}</TAB/{tabEquals + 4}/>{"t/3"}")
                        ' VEd is omitted when the required reinforcement is the input
                        ' (InputAswReq), because that input replaces the shear force.
                        If Not isBottomLayer Then
                            PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
                        Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)
                        End If
                    Case ESupportType.IntermediatesSupports
                        ' Both sides of an intermediate support use t/2. Other support types print
                        ' no support-depth row and no VEd row.
                        .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ComputationSupportDepth}</TAB/{tabEquals + 4}/>{"t/2"}</TAB/{tabValue2}/>{"t/2"}")
                        If Not isBottomLayer Then
                            PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index,
                        Pos.LoadsS.Right.VEd.Value(Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Lineload.kN_m), Lineload.kN_m.Symbol)
                        End If
                End Select
                ' The support depth is one value for the whole support, so it is passed as both
                ' right and left.
                PrintValueLine(g, InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index,
                           Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                ' With the InputAswReq input type the required reinforcement and
                ' area length replace VEd and the loads. InputVd shows only the
                ' area length.
                If isBottomLayer Then
                    PrintValueLine(g, InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index,
                       hdbsPosition.Loads.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), hdbsPosition.Loads.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m²")
                    PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
                       hdbsPosition.Loads.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), hdbsPosition.Loads.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                ElseIf isTopLayer Then

                    PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index,
                    hdbsPosition.Loads.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), hdbsPosition.Loads.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                Else
                    ' Cast-in-situ slabs print area loads with optional line and point loads. Every
                    ' other slab type prints soil pressure instead.
                    If Pos.GeometryS.Slab.SlabType = SlabTyp.CastInSituSlab Then
                        ' Gd and Qd go in as two variable names, so PrintValueLine writes them as
                        ' "Gd+Qd" with one combined value per side.
                        PrintValueLine(g, InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index,
                           Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol, _varNameService.Items("HDBS.Loads.DistributedQd").Name, _varNameService.Items("HDBS.Loads.DistributedQd").Index)

                        'Linienlasten
                        If ((Pos.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.LineLoad)) And (Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001)) _
                       Or ((_t2Support) And (Pos.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.LineLoad)) And (Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001)) Then

                            Dim tmpLeftLineQd As Double = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                            Dim tmpRightLineQd As Double = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                            Dim tmpLineLeftA As Double = Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim tmpLineRightA As Double = Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)

                            ' A side whose own line load is inactive or negligible shows 0 for
                            ' both load and distance. Example: a left line load of 12 kN/m and a
                            ' right point load in two-column mode print left 12 and right 0.
                            If ((Not Pos.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.LineLoad)) Or Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
                                tmpRightLineQd = 0.0
                                tmpLineRightA = 0.0
                            End If

                            If ((Not Pos.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.LineLoad)) Or Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) <= 0.001) Then
                                tmpLeftLineQd = 0.0
                                tmpLineLeftA = 0.0
                            End If

                            PrintValueLine(g, InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index,
                           tmpRightLineQd, tmpLeftLineQd, Lineload.kN_m.Symbol, _varNameService.Items("HDBS.Loads.LineQd").Name, _varNameService.Items("HDBS.Loads.LineQd").Index)
                            ' Passing the same name and index as the second variable makes varName
                            ' equal varName2, so PrintValueLine prints the plain single-variable
                            ' form with the default format.
                            PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index,
                           tmpLineRightA, tmpLineLeftA, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index)
                        End If

                        ' Point loads follow the same rule as line loads: right side active, or
                        ' left side active in two-column mode, with 0.001 kN as the threshold for
                        ' a real load.
                        If ((Pos.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.PointLoad)) And (Math.Abs(Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)) > 0.001)) _
                       Or ((_t2Support) And (Pos.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.PointLoad)) And (Math.Abs(Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)) > 0.001)) Then

                            'Punktlasten
                            Dim tmpLeftPointQd As Double = Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)
                            Dim tmpRightPointQd As Double = Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)
                            Dim tmpPointLeftA As Double = Pos.LoadsS.Left.PointA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim tmpPointRightA As Double = Pos.LoadsS.Right.PointA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim tmpPointLeftb As Double = Pos.LoadsS.Left.PointB.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim tmpPointRightb As Double = Pos.LoadsS.Right.PointB.Value(locAppMeasureUnit.MainLinearUnit)

                            ' Load, distance and width are all zeroed together for an inactive
                            ' side, so a column never shows a width without its load.
                            If ((Not Pos.LoadsS.Right.LoadOption.Equals(Contracts.ELoadOption.PointLoad)) Or Math.Abs(Pos.LoadsS.Right.PointGdQd.Value(Pointload.kN)) <= 0.001) Then
                                tmpRightPointQd = 0.0
                                tmpPointRightA = 0.0
                                tmpPointRightb = 0.0
                            End If

                            If ((Not Pos.LoadsS.Left.LoadOption.Equals(Contracts.ELoadOption.PointLoad)) Or Math.Abs(Pos.LoadsS.Left.PointGdQd.Value(Pointload.kN)) <= 0.001) Then
                                tmpLeftPointQd = 0.0
                                tmpPointLeftA = 0.0
                                tmpPointLeftb = 0.0
                            End If

                            PrintValueLine(g, InputRessource.PointLoad, _varNameService.Items("HDBS.Loads.PointGd").Name, _varNameService.Items("HDBS.Loads.PointGd").Index,
                           tmpRightPointQd, tmpLeftPointQd, Pointload.kN.Symbol, _varNameService.Items("HDBS.Loads.PointQd").Name, _varNameService.Items("HDBS.Loads.PointQd").Index)
                            PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.PointA").Name, _varNameService.Items("HDBS.Loads.PointA").Index,
                           tmpPointRightA, tmpPointLeftA, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.PointA").Name, _varNameService.Items("HDBS.Loads.PointA").Index)
                            PrintValueLine(g, InputRessource.PointloadWidth, _varNameService.Items("HDBS.Loads.PointB").Name, _varNameService.Items("HDBS.Loads.PointB").Index,
                           tmpPointRightb, tmpPointLeftb, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.PointB").Name, _varNameService.Items("HDBS.Loads.PointB").Index)
                        End If
                    Else
                        ' Soil pressure is read from the same distributed-load values that
                        ' cast-in-situ slabs print as Gd+Qd, but under a fixed symbol and index
                        ' instead of names from the variable-name service.
                        PrintValueLine(g, InputRessource.SoilPressure, "</sym/s/>", "0",
                           Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2), Distributedload.kN_m2.Symbol)
                    End If
                End If

                ' These geometry values are single values for the position, so each is passed as
                ' both right and left.
                PrintValueLine(g, InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index,
                           Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                PrintValueLine(g, InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index,
                           Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                PrintValueLine(g, InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index,
                           Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                PrintValueLine(g, $"{ InputRessource.ConcreteCover} {InputRessource.Top}", _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index,
                           Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)
                PrintValueLine(g, $"{ InputRessource.ConcreteCover} {InputRessource.Bottom}", _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index,
                           Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol)

                If Pos.Results IsNot Nothing Then
                    ' If Results holds another result type, the cast throws. The catch block then
                    ' ends the input section at this point with the exception message.
                    Dim Res As EC2CalculationResultHDBS = CType(Pos.Results, EC2CalculationResultHDBS)
                    If Res IsNot Nothing Then

                        ' Formula text for the strut inclination, built from 1.2 and the ratio
                        ' VRd,c / VEd.
                        Dim dicenVarcot = $": {1.2:0.0} / (1 - ({V("V", "Rd,c")} / {V(_varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index)}))"
                        Dim drucknneigungHDBS As String
                        ' Effective heights above 400 mm label the HDB-S inclination with the
                        ' VRd,c / VEd formula. Thinner slabs use the cot expression in d / d0.
                        ' Example: d = 350 mm selects the second text.
                        If hdbsPosition.Geometry.Slab.D.Value(Linear.mm) > 400.0 Then
                            drucknneigungHDBS = dicenVarcot
                        Else
                            drucknneigungHDBS = $": cot[({0.8:0.0}+{0.1:0.0}{Dot}{V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)}/{V("d", "0")}){Dot}{"θ"}-({2.3:0.0}-{1.15:0.00}{Dot}{V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)}/{V("d", "0")})]"
                        End If
                        ' Both rows go through PrintValueLineExt, so a cot theta of zero or below
                        ' prints "-" instead of a number. The second row uses "HDB-S" as its index
                        ' and prints the HDB-S specific results.
                        PrintValueLineExt(g, InputRessource.StrutInclination & dicenVarcot, _varNameService.Items("HDBS.Material.CotTheta").Name, "", Res.Right.cotTheta, Res.Left.cotTheta, "")
                        PrintValueLineExt(g, InputRessource.StrutInclination & drucknneigungHDBS, _varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S", Res.Right.cotThetaHDBS, Res.Left.cotThetaHDBS, "")
                    End If
                End If

                .OutTextRow(False)
                .OutTextRowf(g, B(InputRessource.Material))
                ' Concrete is one material for the position. It is repeated in the left column
                ' only in two-column mode.
                .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.Concrete}</TAB/{tabEquals + 4}/>{Pos.MaterialS.Concrete}</TAB/{tabValue2}/>{IIf(_t2Support, Pos.MaterialS.Concrete, "")} ")

                If Pos.Results IsNot Nothing Then
                    Dim ec2Res As EC2CalculationResultHDBS = CType(Pos.Results, EC2CalculationResultHDBS)
                    ' fcd is printed only when results exist, with two decimals through the
                    ' optional format argument.
                    PrintValueLine(g, InputRessource.concreteCompressionStrength, "f", "cd", ec2Res.Right.fcd, ec2Res.Left.fcd, Distributedload.N_mm2.Symbol, , , "0.00")
                End If

                PrintValueLine(g, InputRessource.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name, _varNameService.Items("HDBS.Material.RhoL").Index, Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%")

                ' transReinf keeps its default of 0 unless the option is the 20 % or 50 % choice.
                ' Any other option prints ">= 0 %".
                Dim transReinf As Double
                If Pos.MaterialS.TransversReinforcementOption.Equals(EMaterialTransversReinforcement.GreaterOrEqual20Percent) Then
                    transReinf = 20
                End If
                If Pos.MaterialS.TransversReinforcementOption.Equals(EMaterialTransversReinforcement.GreaterOrEqual50Percent) Then
                    transReinf = 50
                End If
                ' Unlike the other value rows, both columns here show the same value. The left
                ' column comes right after tabEquals with ">=" instead of "=".
                .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.TransverseReinforcement}</TAB/{tabEquals}/>>= {transReinf} {"%"}</TAB/{tabValue2}/>{IIf(_t2Support, transReinf, "")} {"%"}")
                .OutTextRow(False)
            End With
        Catch ex As Exception
            ' The blank row separates the rows already written from the error message.
            _PageFrame.OutTextRow(False)
            _PageFrame.OutTextRow(g, ex.Message)
        End Try
    End Sub


    Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
        With Me._PageFrame
            ' Without results this section prints nothing, not even its heading.
            If Pos.Results IsNot Nothing Then
                Dim hdbsPosition As IPositionHDBS = Me.Pos
                .OutTextRowf(g, B(InputRessource.Results))
                Dim res As EC2CalculationResultHDBS = CType(Pos.Results, EC2CalculationResultHDBS)
                ' These VEd rows are skipped for the InputAswReq input type, just as
                ' in PrintInput.
                If Not hdbsPosition.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    ' Shear forces use the point-load unit with one decimal. They are skipped for
                    ' InputAswReq, just as the VEd input is in PrintInput.
                    PrintValueLine(g, InputRessource.ShearForceDesignAtCutout, "V", "Ed,max", res.Right.VEdmax, res.Left.VEdmax, locAppMeasureUnit.PointloadUnit.Symbol, , , "0.0")
                    PrintValueLine(g, InputRessource.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", res.Right.VEdc, res.Left.VEdc, locAppMeasureUnit.PointloadUnit.Symbol, , , "0.0")
                End If

                ' The lever-arm row appears only when the design code contains "EC2". The label
                ' records which concrete cover, top (o) or bottom (u), the min() rule uses.
                If Pos.Common.DesignCode.Contains("EC2") Then
                    Dim invLeverArm As String = String.Empty
                    '	min (0.9d; d–2 c_nom,*; d–c_nom,*–30 mm)			
                    Select Case hdbsPosition.Common.SupportType
                        ' At an end support, cast-in-situ and prefabricated slabs use the top
                        ' cover and bottom plates and single foundations use the bottom cover. At
                        ' an intermediate support the two are swapped. Any other slab type leaves
                        ' the rule text empty.
                        Case ESupportType.EndSupport
                            Select Case hdbsPosition.Geometry.Slab.SlabType
                                Case SlabTyp.CastInSituSlab, SlabTyp.PrefabricatedSlab
                                    invLeverArm += $"min ({0.9.ToString("0.0")}d; d–2 c_nom,o; d–c_nom,o–30 mm)"
                                Case SlabTyp.BottomPlate, SlabTyp.SingleFoundation
                                    invLeverArm += $"min ({0.9.ToString("0.0")}d; d–2 c_nom,u; d–c_nom,u–30 mm)"
                            End Select
                        Case ESupportType.IntermediatesSupports
                            Select Case hdbsPosition.Geometry.Slab.SlabType
                                Case SlabTyp.CastInSituSlab, SlabTyp.PrefabricatedSlab
                                    invLeverArm += $"min ({0.9.ToString("0.0")}d; d–2 c_nom,u; d–c_nom,u–30 mm)"
                                Case SlabTyp.BottomPlate, SlabTyp.SingleFoundation
                                    invLeverArm += $"min ({0.9.ToString("0.0")}d; d–2 c_nom,o; d–c_nom,o–30 mm)"
                            End Select
                    End Select
                    PrintValueLine(g, $"{InputRessource.InnerLeverArm}: {invLeverArm}", "z", "", res.Right.z, res.Left.z, locAppMeasureUnit.MainLinearUnit.Symbol)
                End If
                .OutTextRow(False)
                .OutTextRowf(g, B(InputRessource.Resistance))
                PrintValueLine(g, InputRessource.maxShearResistanceWithoutReinforcement, "V", "Rd,c", res.Right.VRdc, res.Left.VRdc, locAppMeasureUnit.PointloadUnit.Symbol, , , "0.0")
                PrintValueLine(g, InputRessource.maxShearResistanceWithReinforcement, "V", "Rd,s", res.Right.VRds, res.Left.VRds, locAppMeasureUnit.PointloadUnit.Symbol, , , "0.0")
                ' VRd,max uses the Ext printer, so a value of zero or below shows "-" without a
                ' unit instead of a number.
                PrintValueLineExt(g, InputRessource.maxShearResistanceReinforcement, "V", "Rd,max", res.Right.VRdc_max, res.Left.VRdc_max, locAppMeasureUnit.PointloadUnit.Symbol, , , "0.0")
                If Not hdbsPosition.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq Then
                    ' The unit suffix depends on the slab-width option, so A s,Vd reads per m² or
                    ' per m. It is printed with no decimals and is skipped for InputAswReq.
                    PrintValueLine(g, InputRessource.TensionFlangeShearReinforcement, "A", "s,Vd", res.Right.AsVd, res.Left.AsVd, locAppMeasureUnit.AsSurfaceUnit.Symbol & GetSurfaceExtension(), , , "0")
                End If
                ' A result with a non-zero ErrorID ends the section after the resistances. Its
                ' notice is framed by two rule lines, and the anchorage note and element list are
                ' skipped.
                If res.ErrorID <> 0 Then
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, InputRessource.ProofOfShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If
                ' The anchorage note is set at 6 points (0.75 × 8). The frame font is restored
                ' before the temporary font is disposed.
                Using f As New Font(.Font.Name, 0.75 * 8.0)
                    Dim tmpFont As Font = .Font
                    .Font = f
                    .OutTextRowf(g, T(InputRessource.EndAnchorageProofOfBendTensileReinforcement, tabIndent))
                    .Font = tmpFont
                End Using
                .OutTextRow(False)
                .LineRow(g)
                ' The element list appears when the right side needs reinforcement, or, in
                ' two-column mode, when the left side does. Otherwise a single "not required" row
                ' is printed.
                If res.Right.IsReinforcementNessessary Or (_t2Support And res.Left.IsReinforcementNessessary) Then
                    ' Format: count x [elements (ex = spacing; ey = spacing)], prefixed with the
                    ' side name only in two-column mode.
                    Dim rSide As String = $"{IIf(_t2Support, InputRessource.RightSide & ":", "")} {res.Right.SumElementsCount} x [{res.Right.SumElements} ({"ex"} = {res.Right.sa} {locAppMeasureUnit.MainLinearUnit.Symbol}; {"ey"} = {res.Right.sb} {locAppMeasureUnit.MainLinearUnit.Symbol})]"
                    ' A side with no elements shows "--" after its name in two-column mode. In
                    ' single-column mode it becomes an empty string.
                    If res.Right.SumElementsCount = 0 Then
                        rSide = $"{IIf(_t2Support, InputRessource.RightSide & $": {"--"}", "")}"
                    End If
                    Dim lSide As String = $"{IIf(_t2Support, InputRessource.LeftSide & ":", "")} {res.Left.SumElementsCount} x [{res.Left.SumElements} ({"ex"} = {res.Left.sa} {locAppMeasureUnit.MainLinearUnit.Symbol}; {"ey"} = {res.Left.sb} {locAppMeasureUnit.MainLinearUnit.Symbol})]"
                    If res.Left.SumElementsCount = 0 Then
                        lSide = $"{IIf(_t2Support, InputRessource.LeftSide & $": {"--"}", "")}"
                    End If

                    Dim descriptionList As List(Of String)
                    .OutTextRowf(g, B(InputRessource.ChoosenShearElements) & ":", True)
                    ' The left side is listed before the right, matching the column order used
                    ' elsewhere. Each side gets its own warning when reinforcement is needed
                    ' outside the HDB area.
                    If _t2Support Then
                        descriptionList = SplitDescription(g, lSide)
                        For Each descriptionSegment As String In descriptionList
                            .OutTextRowf(g, B(descriptionSegment))
                        Next
                        If res.Left.IsShearReinforcementRequiredOutsideOfTheArea Then
                            .OutTextMultiRowf(g, InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)
                        End If
                    End If
                    ' Each wrapped segment is printed as its own row, so long element lists
                    ' continue below instead of running past the page edge.
                    descriptionList = SplitDescription(g, rSide)
                    For Each descriptionSegment As String In descriptionList
                        .OutTextRowf(g, B(descriptionSegment))
                    Next
                    If res.Right.IsShearReinforcementRequiredOutsideOfTheArea Then
                        .OutTextMultiRowf(g, InputRessource.AttentionOutsideTheHDBAreaDeterminedByTheP)
                    End If
                Else
                    Me.PageFrame.OutTextRowf(g, InputRessource.shearReinforcementNotRequired)
                End If
                .LineRow(g)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Exactly selects a per-square-metre area unit, and any other width option selects per metre.
    ''' </summary>
    Private Function GetSurfaceExtension() As String
        Return If(Pos.GeometryS.Slab.SlabWidthOption = ESlabWidthOption.Exactly, "/m²", "/m")
    End Function

    ''' <summary>
    ''' Greedy wrapping at "+" signs. Each part is measured together with the current line and " +
    ''' ". When the combination is wider than the client area, the current line is emitted with a
    ''' trailing " + " and the part starts a new line. Example: parts a, b and c where "a + b" fits
    ''' but "a + b + c" does not give "a + b + " and "c".
    ''' </summary>
    Private Function SplitDescription(g As Graphics, description As String) As List(Of String)
        Dim parts As String() = description.Split({"+"c})
        Dim result As New List(Of String)
        Dim line As String = ""
        For Each part As String In parts
            ' Measures with the frame's current font, so the result depends on the font active
            ' when the method is called.
            Dim segment = g.MeasureString(line + " + " + part, PageFrame.Font)
            If segment.Width > PageFrame.ClientBound.Width Then
                result.Add(line + " + ")
                line = part.Trim
            ElseIf line.Length > 0 Then
                line += " + " + part.Trim
            Else
                line += part.Trim
            End If
            ' einzel teile auffangen
            If Array.IndexOf(parts, part) = parts.Count() - 1 Then
                result.Add(line)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' In two-column mode the left value goes in the equals column and the right value in the
    ''' second column. Single-column mode prints only rightValue. A second variable is shown as
    ''' "name1+name2" only when both its name and index are given and it differs from the first.
    ''' That combined form prints with default ToString, not with format.
    ''' </summary>
    Protected Overridable Sub PrintValueLine(g As Graphics, description As String, varName As String, varIndex As String, rightValue As Double, leftValue As Double, unit As String, Optional varName2 As String = "", Optional varIndex2 As String = "", Optional format As String = "0.##")
        If _t2Support Then
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {leftValue.ToString} {unit}</TAB/{tabValue2}/>{rightValue.ToString} {unit}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {leftValue.ToString(format)} {unit}</TAB/{tabValue2}/>{rightValue.ToString(format)} {unit}")
            End If
        Else
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {rightValue.ToString} {unit}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {rightValue.ToString(format)} {unit}")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same layout and column rules as PrintValueLine, except that a value of zero or below prints
    ''' "-" with no unit. Example: rightValue 0 and leftValue 2.5 in two-column mode print "2.5
    ''' unit" on the left and "-" on the right.
    ''' </summary>
    Protected Overridable Sub PrintValueLineExt(g As Graphics, description As String, varName As String, varIndex As String,
                                                rightValue As Double, leftValue As Double, unit As String, Optional varName2 As String = "", Optional varIndex2 As String = "", Optional format As String = "0.##")
        If _t2Support Then
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {IIf(leftValue > 0, leftValue.ToString, "-")} {IIf(leftValue > 0, unit, "")}</TAB/{tabValue2}/>{IIf(rightValue > 0, rightValue.ToString, "-")} {IIf(rightValue > 0, unit, "")}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {IIf(leftValue > 0, leftValue.ToString(format), "-")} {IIf(leftValue > 0, unit, "")}</TAB/{tabValue2}/>{IIf(rightValue > 0, rightValue.ToString(format), "-")} {IIf(rightValue > 0, unit, "")}")
            End If
        Else
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/>+{varName2}</BOT/{varIndex2}/></TAB/{tabEquals}/>=  {IIf(rightValue > 0, rightValue.ToString, "-")} {IIf(rightValue > 0, unit, "")}")
            Else
                PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>{description}</TAB/{tabVarName}/>{varName}</BOT/{varIndex}/></TAB/{tabEquals}/>=  {IIf(rightValue > 0, rightValue.ToString(format), "-")} {IIf(rightValue > 0, unit, "")}")
            End If
        End If
    End Sub

End Class
