Imports System.Drawing
Imports ASFrame.Extensions
Imports SellaVia
Imports HDB
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Printing.My.Resources

''' <summary>
''' Uses the same "ETANOR" key as the HDB_S class below; the two differ in category and number list.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9", "ETANOR", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingETANOR
    Inherits SpecificShortPrintingETA

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Prints the base material rows first, then adds one row for each aggregate option that is
    ''' set.
    ''' </summary>
    Protected Overrides Sub PrintMaterial(ByRef g As Graphics)
        MyBase.PrintMaterial(g)

        ' When the slab has no NOR material options, nothing beyond the base rows is printed.
        Dim mOptions = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SOLRITO.Project.NORMaterialOptions)()
        If mOptions IsNot Nothing Then

            If mOptions.IsMaximumAggregateSizeD_maxLittle16mm Then
                ' The formatted-row call is used here because the inserted argument carries
                ' </BOT/.../> markup; the other two rows hold plain resource text.
                _PageFrame.OutTextRowf(g, String.Format(InputRessource.MaximumAggregateSizeDMax16Mm, "D</BOT/max/>"))
            End If

            If mOptions.IsCourseAggregateAmountLittle50Procent Then
                _PageFrame.OutTextRow(g, InputRessource.CourseAggregateAmount50)
            End If

            If mOptions.IsSoftRockAsCoarseAggregate Then
                _PageFrame.OutTextRow(g, InputRessource.SoftRockAsCoarseAggregate)
            End If

        End If

    End Sub

    Protected Overrides Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean

        If Me.PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then
            Return True
        Else
            Return False
        End If

    End Function

End Class

<HdbSpecificPrinting(0, "101", "ETANOR", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingETANOR_HDBS
    Inherits SpecificShortPrintingETA_HDBS

    ''' <summary>
    ''' Starts empty and is only filled in PrintHeader. It is appended to the unit of the VEd,c row
    ''' in PrintInput, so that row carries no per-width suffix if the header has not been printed.
    ''' </summary>
    Protected _perBeff As String = ""

    Public Overrides Sub PrintHeader(g As Graphics, Page As Integer)

        ' PrintInput and getZFormula use this service without fetching it again.
        _varNameService = Me.ServiceContainer.GetService(Of IVarNameService)()
        Dim t1, t2 As Single
        Dim t3 As Double
        ' True only for intermediate supports. It shifts the tab stops further left, shows the
        ' Left/Right heading and supplies the left lever arm in PrintInput.
        _t2Support = Me.Pos.Common.SupportType.Equals(SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports)
        ' Gives a suffix of the form "/" plus the formatted Beff variable, which later turns a
        ' force unit into force per effective width.
        _perBeff = $"/{V(_varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index)}"

        t1 = 0
        t2 = 163.0!
        ' Shifts every tab stop left by the amount the client width falls short of 163, and never
        ' shifts right. A width of 150 gives t3 = 13, so the one-sided stops become 117, 127 and
        ' 152; a width of 180 gives t3 = 0 and leaves 130, 140 and 165.
        t3 = System.Math.Max(t1, t2 - _PageFrame.ClientBound.Width)

        If Not _t2Support Then
            tabVarName = 130.0 - t3
            tabEquals = 140.0 - t3
            tabValue2 = 165.0 - t3
        Else
            tabVarName = 105.0 - t3
            tabEquals = 115.0 - t3
            tabValue2 = 140.0 - t3
        End If


        DesignCode = CType(DesignCodeService.Code, SOLRITO.Project.DesignCode)
        ' Reads the description text of the entry assembly's first AssemblyDescription attribute
        ' and prints it as the version.
        Dim version = CType(Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(Reflection.AssemblyDescriptionAttribute), False)(0), Reflection.AssemblyDescriptionAttribute).Description

        With Me._PageFrame

            Dim str As String

            str = $"{HeaderRessource.ShearReinforcementForSlabs} {HeaderRessource.AccordingToCalculationBase} {"EN 1992-1-1"}"
            ' Prints the two title rows in an 8.5-size font. The frame's own font is put back
            ' before End Using disposes the temporary one, so the frame never keeps a disposed
            ' font.
            Using nfont As New Font(.Font.Name, 8.5)
                Dim ofont = .Font
                .Font = nfont

                .OutTextMultiRowf(g, $"{"DALNONO"} - {str & String.Format(" ({0})", "NS-EN 1992-1-1/NA:2008")}")
                .OutTextRowf(g, $"{HeaderRessource.DalnonoLanladex} {HeaderRessource.CalculationProgramm} HDB, {HeaderRessource.Version} {version}")

                .Font = ofont
            End Using
            .OutTextRow()
            ' Prints the disclaimer in a 6-size font, using the same swap-and-restore pattern as
            ' the title rows.
            Using dfont As New Font(.Font.Name, 6)
                Dim ofont = .Font
                .Font = dfont
                .OutTextMultiRowf(g, HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")
                .Font = ofont
            End Using
            .OutTextRow()
        End With

    End Sub

    ''' <summary>
    ''' Writes the geometry/material block, then the effects block. Each value row passes the
    ''' right-side value before the left-side value.
    ''' </summary>
    Public Overrides Sub PrintInput(g As Graphics, Page As Integer)

        ' At most one of these flags is set. When neither is set, the final branch prints VEd
        ' followed by either area and line loads or soil pressure.
        Dim isShear As Boolean = Me.Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq
        Dim isMoment As Boolean = Me.Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd
        ' Any exception stops the rest of the input block. Rows already written stay, followed by
        ' the exception message and one empty row.
        Try
            With Me._PageFrame
                If _t2Support Then
                    ' This column heading appears only in the two-sided case, aligned over the
                    ' tabEquals and tabValue2 columns.
                    .OutTextRowf(g, $"</TAB/{tabEquals}/>   {B(InputRessource.LeftSide)}</TAB/{tabValue2}/>{B(InputRessource.RightSide)}")
                End If

                .OutTextRowf(g, B(InputRessource.GeometryAndMaterial))
                ' Geometry is shared by both sides, so the same value is passed for both columns.
                Me.PrintValueLine(g, InputRessource.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name, _varNameService.Items("HDBS.Support.T").Index, Me.Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), Me.Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")

                Me.PrintValueLine(g, InputRessource.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index, Me.Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), Me.Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
                Me.PrintValueLine(g, InputRessource.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name, _varNameService.Items("HDBS.Slab.H").Index, Me.Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), Me.Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")

                ' Cover values keep up to two decimals ("0.##"), where the other geometry rows
                ' round to one.
                Me.PrintValueLine(g, InputRessource.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name, _varNameService.Items("HDBS.Slab.Co").Index, Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")
                ' The empty label places Cu on a row directly under the cover row.
                Me.PrintValueLine(g, "", _varNameService.Items("HDBS.Slab.Cu").Name, _varNameService.Items("HDBS.Slab.Cu").Index, Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")

                Me.PrintValueLine(g, InputRessource.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index, Me.Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), Me.Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")

                ' With results present, z comes from the calculation of each side, and the left
                ' value is 0 unless there are two sides. Without results, the geometry's own z is
                ' shown for both sides.
                If Me.Pos.Results IsNot Nothing Then
                    Dim cr = DirectCast(Me.Pos.Results, SOLRITO.Results.EC2CalculationResultHDBS)
                    ' IIf evaluates both arguments, so cr.Left.z is read even when the left value
                    ' printed is 0.
                    Me.PrintValueLine(g, $"{InputRessource.InnerLeverArm} {getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index, cr.Right.z, IIf(_t2Support, cr.Left.z, 0), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
                Else
                    Me.PrintValueLine(g, $"{InputRessource.InnerLeverArm} {getZFormula()}", _varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index, Me.Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), Me.Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
                End If
                ' This row is built by hand with tab markup. The second column stays blank for
                ' one-sided supports, and the steel grade is a fixed literal.
                .OutTextRowf(g, $"</TAB/{tabIndent}/>{InputRessource.ConcreteAndReinforcementSteel}</TAB/{tabEquals}/>{$"{Pos.MaterialS.Concrete} / {"B500"}"}</TAB/{tabValue2}/>{IIf(_t2Support, $"{Pos.MaterialS.Concrete} / {"B500"}", "")} ")
                Me.PrintValueLine(g, InputRessource.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name, _varNameService.Items("HDBS.Material.RhoL").Index, Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%", "", "", "0.##")

                If Me.Pos.MaterialS.IsMaximumAggregateSizeD_maxLittle16mm Then
                    ' The tab prefix is added after formatting, so only the message's own
                    ' placeholder receives the markup argument.
                    _PageFrame.OutTextRowf(g, $"</TAB/{tabIndent}/>" & String.Format(InputRessource.MaximumAggregateSizeDMax16Mm, "D</BOT/max/>"))
                End If

                If Me.Pos.MaterialS.IsCourseAggregateAmountLittle50Procent Then
                    ' The prefix is joined into the format string before formatting, so {0}
                    ' becomes tabIndent. Any other brace placeholder in the resource text would be
                    ' filled or would make Format throw, which the Catch then prints.
                    _PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>" & InputRessource.CourseAggregateAmount50, tabIndent))
                End If

                If Me.Pos.MaterialS.IsSoftRockAsCoarseAggregate Then
                    _PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>" & InputRessource.SoftRockAsCoarseAggregate, tabIndent))
                End If


                .OutTextRow()
                .OutTextRowf(g, B(InputRessource.Effects))
                If isShear Then
                    ' The area unit gets "/m²" appended, so required reinforcement prints per
                    ' square metre.
                    Me.PrintValueLine(g, InputRessource.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index, Pos.LoadsS.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), Pos.LoadsS.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m²", "", "", "0.#")
                    Me.PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
                ElseIf isMoment Then
                    Me.PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Measurement.Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Measurement.Lineload.kN_m), Measurement.Lineload.kN_m.Symbol, "", "", "0.#")
                    Me.PrintValueLine(g, InputRessource.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name, _varNameService.Items("HDBS.Loads.AreaLength").Index, Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")
                Else
                    Me.PrintValueLine(g, InputRessource.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index, Pos.LoadsS.Right.VEd.Value(Measurement.Lineload.kN_m), Pos.LoadsS.Left.VEd.Value(Measurement.Lineload.kN_m), Measurement.Lineload.kN_m.Symbol, "", "", "0.#")
                    ' Cast-in-situ slabs print area loads, optional line loads and design shear
                    ' forces; every other slab type prints only a soil-pressure row.
                    If Me.Pos.GeometryS.Slab.SlabType = SlabTyp.CastInSituSlab Then
                        ' The Qd variable is passed as the second name, so Gd and Qd share one row
                        ' of combined values.
                        Me.PrintValueLine(g, InputRessource.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name, _varNameService.Items("HDBS.Loads.DistributedGd").Index, Pos.LoadsS.Right.DistributedGdQd.Value(Measurement.Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Measurement.Distributedload.kN_m2), Measurement.Distributedload.kN_m2.Symbol, _varNameService.Items("HDBS.Loads.DistributedQd").Name, _varNameService.Items("HDBS.Loads.DistributedQd").Index, "0.#")
                        ' Line-load rows appear when the right side has a line load above 0.001
                        ' kN/m in magnitude, or, with two supports, the left side does. For
                        ' example, right 0 and left 5 kN/m with two supports prints the rows, and
                        ' the right side then shows 0.
                        If (Me.Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) And System.Math.Abs(Me.Pos.LoadsS.Right.LineGdQd.Value(Measurement.Lineload.kN_m)) > 0.001) Or (Me._t2Support And Me.Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) And System.Math.Abs(Me.Pos.LoadsS.Left.LineGdQd.Value(Measurement.Lineload.kN_m)) > 0.001) Then
                            Dim lGdQd_Left = Me.Pos.LoadsS.Left.LineGdQd.Value(Measurement.Lineload.kN_m)
                            Dim lGdQd_Right = Me.Pos.LoadsS.Right.LineGdQd.Value(Measurement.Lineload.kN_m)
                            Dim lA_Left = Me.Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim lA_Right = Me.Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                            ' A side that does not qualify has its load and distance zeroed, so
                            ' its column shows 0 instead of the entered values.
                            If Not Me.Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) Or System.Math.Abs(Me.Pos.LoadsS.Right.LineGdQd.Value(Measurement.Lineload.kN_m)) <= 0.001 Then
                                lGdQd_Right = 0.0
                                lA_Right = 0.0
                            End If
                            If Not Me.Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) Or System.Math.Abs(Me.Pos.LoadsS.Left.LineGdQd.Value(Measurement.Lineload.kN_m)) <= 0.001 Then
                                lGdQd_Left = 0.0
                                lA_Left = 0.0
                            End If
                            Me.PrintValueLine(g, InputRessource.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name, _varNameService.Items("HDBS.Loads.LineGd").Index, lGdQd_Right, lGdQd_Left, Measurement.Lineload.kN_m.Symbol, _varNameService.Items("HDBS.Loads.LineQd").Name, _varNameService.Items("HDBS.Loads.LineQd").Index, "0.#")
                            ' The LineA name is passed twice, once as the main name and once as
                            ' the second name.
                            Me.PrintValueLine(g, InputRessource.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, lA_Right, lA_Left, locAppMeasureUnit.MainLinearUnit.Symbol, _varNameService.Items("HDBS.Loads.LineA").Name, _varNameService.Items("HDBS.Loads.LineA").Index, "0.#")
                        End If
                        If Me.Pos.Results IsNot Nothing Then
                            Dim cr = DirectCast(Me.Pos.Results, SOLRITO.Results.EC2CalculationResultHDBS)
                            If Me.Pos.Common.ShearReinforcementInputType <> SOLRITO.Contracts.HDBS.EShearReinforcementInputType.InputAswReq Then
                                ' Only the VEd,c row gets the per-width suffix set in PrintHeader;
                                ' the VEd,max row below keeps the bare force unit.
                                Me.PrintValueLine(g, InputRessource.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", cr.Right.VEdc, cr.Left.VEdc, locAppMeasureUnit.PointloadUnit.Symbol & _perBeff, "", "", "0.#")
                                Me.PrintValueLine(g, InputRessource.ShearForceDesignAtCutout, "V", "Ed,max", cr.Right.VEdmax, cr.Left.VEdmax, locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.#")
                            End If
                        End If
                    Else
                        ' For non-cast-in-situ slabs the distributed Gd+Qd value is labelled as
                        ' soil pressure, not as area load.
                        Me.PrintValueLine(g, InputRessource.SoilPressure, _varNameService.Items("StaticLoad.Sigma0").Name, _varNameService.Items("StaticLoad.Sigma0").Index, Pos.LoadsS.Right.DistributedGdQd.Value(Measurement.Distributedload.kN_m2), Pos.LoadsS.Left.DistributedGdQd.Value(Measurement.Distributedload.kN_m2), Measurement.Distributedload.kN_m2.Symbol, "", "", "0.#")
                    End If
                End If
                ' This empty row is written only when the whole block succeeds; on failure the
                ' Catch writes its own empty row after the message.
                .OutTextRow()
            End With
        Catch ex As Exception
            _PageFrame.OutTextRow(g, ex.Message)
            _PageFrame.OutTextRow()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty string unless z is the blanket 0.9 d (DMinus10). In that case it returns " = 0.9 d".
    ''' The 0.9 is formatted with the current culture, so a Norwegian culture prints "0,9".
    ''' </summary>
    Private Function getZFormula() As String
        ' PrintHeader must already have set _varNameService, because the DMinus10 branch reads the
        ' name and index of the slab's D variable through it.
        If Not Me.Pos.GeometryS.Slab.InputOptions.Equals(ESlabInputOption.DMinus10) Then
            Return String.Empty
        Else
            Return $" = {0.9} {V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)}"
        End If

    End Function

End Class
