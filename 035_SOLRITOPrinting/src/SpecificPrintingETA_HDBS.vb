' Prints a shear-reinforcement report for an HDB-S position in three sections: a header, the input
' data and the calculation. Each section is drawn row by row onto the shared _PageFrame with the
' given Graphics. PrintHeader must run before the other two sections because it assigns the fields
' they read: the variable-name service, the two-sided flag _t2Support, the per-width unit suffix
' _perBeff and the three tab positions. Most value rows go through PrintValueLine or
' PrintValueLineExt, which print one value column for a single support and a left and a right
' column for intermediate supports. Input values come from Pos geometry, material and loads. The
' calculation section reads an EC2CalculationResultHDBS cast from Pos.Results and prints only
' headings and rules when no result exists.
Option Explicit On

Imports System.Drawing
Imports SOLRITO.Results
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Common
Imports RessHeader = SOLRITO.Printing.My.Resources.HeaderRessource
Imports RessInput = SOLRITO.Printing.My.Resources.InputRessource

''' <summary>
''' Overrides PrintHeader, PrintInput and PrintCalculation of SpecificPrintingEC2_HDBS. The helpers
''' below are declared Overloads, so each one hides only a base member with exactly the same
''' signature and leaves base overloads with other signatures callable.
''' </summary>
<HdbSpecificPrinting(0, "101", "ETAD", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingETA_HDBS
    Inherits SpecificPrintingEC2_HDBS

    ''' <summary>
    ''' Unit suffix appended to force and resistance units so that they read per effective slab
    ''' width. PrintHeader builds it from the Beff variable name and index. It stays empty until
    ''' then, so rows printed before the header would carry the bare unit.
    ''' </summary>
    Private _perBeff As String = ""


    ''' <summary>PrintHeader- function </summary>
    Public Overrides Sub PrintHeader(ByVal g As Drawing.Graphics, Page As Integer)

        ' Fetched on every header print. PrintInput, PrintCalculation and getZFormula look up
        ' every printed symbol through this service by key, for example "HDBS.Slab.D", so they
        ' depend on this assignment having run first.
        _varNameService = MyBase.ServiceContainer.GetService(Of IVarNameService)


        ' Intermediate supports mean a two-sided layout. In that case PrintValueLine prints a left
        ' and a right column, and the calculation also checks the left side for required
        ' reinforcement. Any other support type prints only the right-side value.
        _t2Support = (Pos.Common.SupportType = ESupportType.IntermediatesSupports)


        ' Computed once per header so that the many resistance and force rows can append it to the
        ' point-load unit symbol.
        _perBeff = String.Format("/{0}", _
                                     V(_varNameService.Items("HDBS.Slab.Beff").Name, _varNameService.Items("HDBS.Slab.Beff").Index))

        ' Moves every tab stop left when the client area is narrower than 163. For example, a
        ' width of 150 gives an offset of 13, so a single-support layout puts tabVarName at 117,
        ' tabEquals at 127 and tabValue2 at 152. A width of 163 or more gives an offset of 0.
        Dim offset As Double = Math.Max(0.0F, 163.0F - _PageFrame.ClientBound.Width)

        ' The single-sided layout keeps the name and value columns further right because only one
        ' value column follows. The two-sided layout moves each stop 25 units left to leave room
        ' for the second value column at tabValue2.
        If _t2Support = False Then
            tabVarName = 130 - offset
            tabEquals = 140 - offset
            tabValue2 = 165 - offset
        Else
            tabVarName = 105 - offset
            tabEquals = 115 - offset
            tabValue2 = 140 - offset

        End If

        DesignCode = CType(DesignCodeService.Code, SOLRITO.Project.DesignCode)

        ' Takes the description attribute of the entry assembly as the version text. GetValue(0)
        ' throws on an empty attribute array, so the header requires the entry assembly to carry
        ' an AssemblyDescriptionAttribute.
        Dim tt As System.Reflection.AssemblyDescriptionAttribute = _
                     CType(CType(System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False),
                System.Reflection.AssemblyDescriptionAttribute()).GetValue(0), System.Reflection.AssemblyDescriptionAttribute)
        Dim VersionString As String = CType(tt, System.Reflection.AssemblyDescriptionAttribute).Description


        ' The frame's font is saved, replaced for the heading rows and restored before the Using
        ' block disposes the temporary font, so later rows never draw with a disposed font.
        With _PageFrame
            Using fontRubrik As New Font(.Font.Name, 8.5)
                Dim tmpFont As Font = .Font
                .Font = fontRubrik

                Dim headline As String = String.Format("{0} {1} {2}",
                              RessHeader.ShearReinforcementForSlabs,
                              RessHeader.AccordingToCalculationBase, "Z-15.1-249")
                ' The headline is printed with the multi-row call so that it can wrap when the
                ' combined text is wider than the page.
                .OutTextMultiRowf(g, String.Format("{0} - {1}", "DALNONO", headline))
                .OutTextRowf(g, String.Format("{0} {1} {2}, {3} {4}", RessHeader.DalnonoLanladex, RessHeader.CalculationProgramm,
                              "HDB",
                              RessHeader.Version, VersionString))

                .Font = tmpFont
            End Using
            ' A blank row separates the program line from the small-print note that follows.
            .OutTextRow()

            ' A 6-point font is used for the applicability note, swapped in and restored the same
            ' way as the heading font above.
            Using fontSmall As New Font(.Font.Name, 6)
                Dim tmpFont As Font = .Font
                .Font = fontSmall

                .OutTextMultiRowf(g, RessHeader.TheDesignIncludingTheStaticValuesDoesOnlyApply, "{0}")

                .Font = tmpFont
            End Using
            .OutTextRow()
        End With


    End Sub


    ''' <summary>PrintInput - function </summary>
    ''' <remarks>if a position is available inside the global data model
    ''' than all input data from the position </remarks>
    Public Overrides Sub PrintInput(ByVal g As Drawing.Graphics, Page As Integer)

        ' The input type selects one of three load blocks below. InputAswReq prints the required
        ' reinforcement and area length. InputVd prints the shear force and area length. Any other
        ' type prints the shear force followed by area and line loads or soil pressure.
        Dim isT1ShearForce As Boolean = (Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq)
        Dim isT2DistributedLoad As Boolean = (Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputVd)


        With _PageFrame

            ' Any exception while printing the input ends the section with a blank row and the
            ' exception's message. Rows already output stay on the page.
            Try

                'Für 2-seitige Lagerung Tabulator bei L EIN Rückzug machen damit alle in einer Flucht sind
                If _t2Support Then
                    ' Column captions appear only for two-sided support: LeftSide at tabEquals and
                    ' RightSide at tabValue2. This matches PrintValueLine, which writes leftValue
                    ' in the first column and rightValue in the second.
                    .OutTextRowf(g, String.Format("</TAB/{0}/>   {1}</TAB/{2}/>{3}",
                                  tabEquals, B(RessInput.LeftSide), tabValue2, B(RessInput.RightSide)))
                End If

                ' Section heading for the geometry rows. Each row below is one PrintValueLine call
                ' keyed into the variable-name service.
                .OutTextRowf(g, B(RessInput.GeometryAndMaterial))

                ' Geometry is shared by both sides, so the same value is passed as both right and
                ' left. It is converted to the application's main linear unit and printed with at
                ' most one decimal.
                Call PrintValueLine(g, RessInput.SupportingDepth, _varNameService.Items("HDBS.Support.T").Name,
                              _varNameService.Items("HDBS.Support.T").Index,
                              Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit),
                              Pos.GeometryS.Support.T.Value(locAppMeasureUnit.MainLinearUnit),
                              locAppMeasureUnit.MainLinearUnit.Symbol,
                              "", "", "0.#")


                ' The effective width is printed in the same unit as the rest of the geometry. Its
                ' symbol is the one embedded in _perBeff.
                Call PrintValueLine(g, RessInput.EffectiveSlabWidth, _varNameService.Items("HDBS.Slab.Beff").Name,
                                _varNameService.Items("HDBS.Slab.Beff").Index,
                                Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit),
                                Pos.GeometryS.Slab.Beff.Value(locAppMeasureUnit.MainLinearUnit),
                                locAppMeasureUnit.MainLinearUnit.Symbol,
                                "", "", "0.#")

                Call PrintValueLine(g, RessInput.SlabThickness, _varNameService.Items("HDBS.Slab.H").Name,
                              _varNameService.Items("HDBS.Slab.H").Index,
                              Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit),
                              Pos.GeometryS.Slab.H.Value(locAppMeasureUnit.MainLinearUnit),
                              locAppMeasureUnit.MainLinearUnit.Symbol,
                              "", "", "0.#")

                ' Both covers use "0.##", so they show up to two decimals, unlike the other
                ' geometry rows.
                Call PrintValueLine(g, RessInput.ConcreteCover, _varNameService.Items("HDBS.Slab.Co").Name,
                           _varNameService.Items("HDBS.Slab.Co").Index,
                           Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit),
                           Pos.GeometryS.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit),
                           locAppMeasureUnit.MainLinearUnit.Symbol,
                           "", "", "0.##")
                ' The empty description leaves the label column blank, so the lower cover reads as
                ' a continuation of the concrete-cover row above it.
                Call PrintValueLine(g, "", _varNameService.Items("HDBS.Slab.Cu").Name,
                           _varNameService.Items("HDBS.Slab.Cu").Index,
                                  Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit),
                                  Pos.GeometryS.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit),
                                  locAppMeasureUnit.MainLinearUnit.Symbol,
                                  "", "", "0.##")

                ' The effective height is printed from the geometry input. getZFormula and the
                ' calculation labels refer to it through the same "HDBS.Slab.D" key.
                Call PrintValueLine(g, RessInput.EffectiveHeight, _varNameService.Items("HDBS.Slab.D").Name,
                             _varNameService.Items("HDBS.Slab.D").Index,
                             Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit),
                              Pos.GeometryS.Slab.D.Value(locAppMeasureUnit.MainLinearUnit),
                             locAppMeasureUnit.MainLinearUnit.Symbol,
                             "", "", "0.#")

                ' With a result, the lever arm comes from the calculated z of each side. The left
                ' value is 0 for single support because that column is not printed. Without a
                ' result, the geometry input Z is shown for both sides. getZFormula appends
                ' formula text only for the DMinus10 input option.
                If Pos.Results IsNot Nothing Then
                    ' If Pos.Results holds another result type, CType throws InvalidCastException
                    ' here. The Catch below then turns it into a message row.
                    Dim tmp = CType(Pos.Results, EC2CalculationResultHDBS)
                    Call PrintValueLine(g, String.Format("{0} {1}", RessInput.InnerLeverArm, getZFormula), _varNameService.Items("HDBS.Slab.Z").Name,
                                                       _varNameService.Items("HDBS.Slab.Z").Index,
                                                       tmp.Right.z, IIf(_t2Support, tmp.Left.z, 0),
                                                       locAppMeasureUnit.MainLinearUnit.Symbol,
                                                        "", "", "0.#")
                Else
                    Call PrintValueLine(g, String.Format("{0} {1}", RessInput.InnerLeverArm, getZFormula), _varNameService.Items("HDBS.Slab.Z").Name,
                                                      _varNameService.Items("HDBS.Slab.Z").Index,
                                                      Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit),
                                                      Pos.GeometryS.Slab.Z.Value(locAppMeasureUnit.MainLinearUnit),
                                                      locAppMeasureUnit.MainLinearUnit.Symbol,
                                                       "", "", "0.#")

                End If

                ' This row is built directly rather than through PrintValueLine. The second column
                ' is filled only for two-sided support. The steel grade is a literal and is not
                ' read from the material data.
                .OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</TAB/{4}/>{5} ",
                                               tabIndent,
                                               RessInput.ConcreteAndReinforcementSteel,
                                               tabEquals, String.Format("{0} / {1}", Pos.MaterialS.Concrete, "B500"),
                                               tabValue2, IIf(_t2Support, String.Format("{0} / {1}", Pos.MaterialS.Concrete, "B500"), "")))


                ' The main reinforcement ratio is printed in percent and is the same for both
                ' sides.
                Call PrintValueLine(g, RessInput.MainReinforcementPercentage, _varNameService.Items("HDBS.Material.RhoL").Name,
                         _varNameService.Items("HDBS.Material.RhoL").Index,
                                   Pos.MaterialS.RhoL, Pos.MaterialS.RhoL, "%", "", "", "0.##")

                ' Maps the transverse reinforcement option to a percentage: 20 for
                ' GreaterOrEqual20Percent, 50 for GreaterOrEqual50Percent and 0 for any other
                ' option. The row is printed with no variable name.
                Dim percent_qws_rho_L As Double = 0
                If Pos.MaterialS.TransversReinforcementOption = EMaterialTransversReinforcement.GreaterOrEqual20Percent Then
                    percent_qws_rho_L = 20
                End If

                If Pos.MaterialS.TransversReinforcementOption = EMaterialTransversReinforcement.GreaterOrEqual50Percent Then
                    percent_qws_rho_L = 50
                End If

                Call PrintValueLine(g, RessInput.TransverseReinforcementAsPercentOfMainReinforcment, "", "", percent_qws_rho_L, percent_qws_rho_L, "%", "", "", "0.##")

                ' A blank row and the Effects heading start the load block. Its content depends on
                ' the input type read at the top of the method.
                .OutTextRow()
                .OutTextRowf(g, B(RessInput.Effects))

                If isT1ShearForce Then

                    ' The unit is the surface unit symbol followed by "/m²". Right and left values
                    ' are read separately because loads differ per side.
                    Call PrintValueLine(g, RessInput.RequiredShearReinforcement, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name,
                             _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index,
                             Pos.LoadsS.Right.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit),
                             Pos.LoadsS.Left.RequiredShearReinforcement.Value(locAppMeasureUnit.AsSurfaceUnit),
                             String.Concat(locAppMeasureUnit.AsSurfaceUnit.Symbol, "/m²"), "", "", "0.#")


                    ' The area length is paired with the required reinforcement in this mode and
                    ' with the shear force in the InputVd mode.
                    Call PrintValueLine(g, RessInput.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name,
                             _varNameService.Items("HDBS.Loads.AreaLength").Index,
                             Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit),
                             Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit),
                             locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.#")

                ElseIf isT2DistributedLoad Then

                    ' Shear forces are always converted to and labelled in kN/m, whatever units
                    ' the application has configured.
                    Call PrintValueLine(g, RessInput.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name,
                                                _varNameService.Items("HDBS.Loads.VEd").Index,
                                                Pos.LoadsS.Right.VEd.Value(Lineload.kN_m),
                                               Pos.LoadsS.Left.VEd.Value(Lineload.kN_m),
                                                Lineload.kN_m.Symbol, "", "", "0.#")

                    Call PrintValueLine(g, RessInput.AreaLength, _varNameService.Items("HDBS.Loads.AreaLength").Name,
                                     _varNameService.Items("HDBS.Loads.AreaLength").Index,
                                      Pos.LoadsS.Right.AreaLength.Value(locAppMeasureUnit.MainLinearUnit),
                                      Pos.LoadsS.Left.AreaLength.Value(locAppMeasureUnit.MainLinearUnit),
                                      locAppMeasureUnit.MainLinearUnit.Symbol,
                                      "", "", "0.#")

                Else

                    ' This fallback mode prints the shear force and then the loads that act on the
                    ' slab.
                    Call PrintValueLine(g, RessInput.ShearForce, _varNameService.Items("HDBS.Loads.VEd").Name,
                                                      _varNameService.Items("HDBS.Loads.VEd").Index,
                                                     Pos.LoadsS.Right.VEd.Value(Lineload.kN_m),
                                                    Pos.LoadsS.Left.VEd.Value(Lineload.kN_m),
                                                     Lineload.kN_m.Symbol, "", "", "0.#")


                    ' Only cast-in-situ slabs show a design area load with a line load. All other
                    ' slab types print soil pressure from the same DistributedGdQd field.
                    If Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab Then
                        'dann wie bis jetzt die Flächenlast darstellen
                        Call PrintValueLine(g, RessInput.AreaLoad, _varNameService.Items("HDBS.Loads.DistributedGd").Name,
                                            _varNameService.Items("HDBS.Loads.DistributedGd").Index,
                                             Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2),
                                            Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2),
                                             Distributedload.kN_m2.Symbol,
                                             _varNameService.Items("HDBS.Loads.DistributedQd").Name,
                                             _varNameService.Items("HDBS.Loads.DistributedQd").Index,
                                             "0.#")

                        ' A line-load block is printed when the right side has the LineLoad option
                        ' with a magnitude above 0.001 kN/m, or, for two-sided support, when the
                        ' left side meets the same test. The tolerance treats near-zero values as
                        ' no load.
                        If (Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) > 0.001) Or
                         (_t2Support And Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) And Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) > 0.001) Then

                            ' Both sides are read first. Then each side without an effective line
                            ' load is zeroed together with its distance. For example, right
                            ' LineLoad 5 kN/m at 0.3 with a left option other than LineLoad prints
                            ' right 5 and 0.3, and left 0 and 0.
                            Dim ll As Double = Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)
                            Dim rl As Double = Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)
                            Dim ll_a As Double = Pos.LoadsS.Left.LineA.Value(locAppMeasureUnit.MainLinearUnit)
                            Dim rl_a As Double = Pos.LoadsS.Right.LineA.Value(locAppMeasureUnit.MainLinearUnit)

                            If Not Pos.LoadsS.Right.LoadOption.Equals(ELoadOption.LineLoad) Or Math.Abs(Pos.LoadsS.Right.LineGdQd.Value(Lineload.kN_m)) <= 0.001 Then
                                rl = 0.0
                                rl_a = 0.0
                            End If

                            If Not Pos.LoadsS.Left.LoadOption.Equals(ELoadOption.LineLoad) Or Math.Abs(Pos.LoadsS.Left.LineGdQd.Value(Lineload.kN_m)) <= 0.001 Then
                                ll = 0.0
                                ll_a = 0.0
                            End If

                            ' LineQd is passed as a second variable, so PrintValueLine takes its
                            ' two-name branch. That branch formats values with plain ToString
                            ' instead of "0.#".
                            Call PrintValueLine(g, RessInput.LineLoad, _varNameService.Items("HDBS.Loads.LineGd").Name,
                                                _varNameService.Items("HDBS.Loads.LineGd").Index,
                                                rl,
                                                ll,
                                                Lineload.kN_m.Symbol,
                                                _varNameService.Items("HDBS.Loads.LineQd").Name,
                                                _varNameService.Items("HDBS.Loads.LineQd").Index,
                                                "0.#")


                            'nur wenn eine Linienlast vorhanden ist sie darstellen
                            Call PrintValueLine(g, RessInput.SpaceFromBearingEdge, _varNameService.Items("HDBS.Loads.LineA").Name,
                                             _varNameService.Items("HDBS.Loads.LineA").Index,
                                              rl_a,
                                              ll_a,
                                              locAppMeasureUnit.MainLinearUnit.Symbol,
                                              _varNameService.Items("HDBS.Loads.LineA").Name,
                                             _varNameService.Items("HDBS.Loads.LineA").Index,
                                              "0.#")

                        End If

                        'Bemessungs-Querkraft Right, Left

                        If Pos.Results IsNot Nothing Then

                            ' The design shear forces are shown only when a result exists. The
                            ' per-side VEdc and VEdmax come from the calculation, not from the
                            ' input.
                            Dim tmp = CType(Pos.Results, EC2CalculationResultHDBS)

                            If Not (Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.InputAswReq) Then

                                ' VEdc carries the per-width suffix. VEdmax on the next row uses
                                ' the bare point-load unit.
                                Call PrintValueLine(g, RessInput.ShearForceDesignAtEffectiveHeight, "V", "Ed,c", tmp.Right.VEdc, tmp.Left.VEdc,
                                      String.Concat(locAppMeasureUnit.PointloadUnit.Symbol, _perBeff), "", "", "0.#")

                                Call PrintValueLine(g, RessInput.ShearForceDesignAtCutout, "V", "Ed,max", tmp.Right.VEdmax, tmp.Left.VEdmax,
                                      locAppMeasureUnit.PointloadUnit.Symbol, "", "", "0.#")

                            End If

                        End If

                    Else

                        ' Soil pressure is looked up under a "StaticLoad" key rather than an
                        ' "HDBS" one. It shows the same DistributedGdQd values that the
                        ' cast-in-situ branch prints as area load.
                        Call PrintValueLine(g, RessInput.SoilPressure, _varNameService.Items("StaticLoad.Sigma0").Name,
                                            _varNameService.Items("StaticLoad.Sigma0").Index,
                                            Pos.LoadsS.Right.DistributedGdQd.Value(Distributedload.kN_m2),
                                            Pos.LoadsS.Left.DistributedGdQd.Value(Distributedload.kN_m2),
                                            Distributedload.kN_m2.Symbol,
                                            "", "", "0.#")

                    End If

                End If

                ' The closing blank row is reached only on success. On an exception, the Catch
                ' prints its own blank row before the message.
                .OutTextRow()


            Catch ex As Exception

                ' Uses _PageFrame directly inside the With block, which targets the same object,
                ' so the error rows follow the rows already written.
                _PageFrame.OutTextRow()
                _PageFrame.OutTextRow(g, ex.Message)

            End Try


        End With

    End Sub


    ''' <summary> PrintCalcultaion -function  </summary>
    ''' <remarks>Print the calculation procedure at this part of the PrintingItem.
    '''</remarks>

    Public Overrides Sub PrintCalculation(ByVal g As Drawing.Graphics, Page As Integer)

        ' Unlike PrintInput, this method catches nothing. A missing variable key or a result of
        ' another type propagates to the caller.
        With _PageFrame

            Dim res As Results.EC2CalculationResultHDBS

            ' The Resistances heading is printed even when no result exists. Only the rows that
            ' follow depend on Pos.Results.
            .OutTextRowf(g, B(RessInput.Resistances))

            If Pos.Results IsNot Nothing Then

                res = CType(Pos.Results, EC2CalculationResultHDBS)

                ' The label shows the coefficient formula as text. The printed values are the
                ' calculated CRdc of each side.
                Call PrintValueLine(g, String.Format("{0} = {1} / {2}", V("C", "Rd,c"), 0.15, V(S("g"), "c")),
                                               "", "", res.Right.CRdc, res.Left.CRdc, "", "", "", "0.##")

                Call PrintValueLine(g, String.Format("{0} = min(1 + √(200/{1});2)", "k", V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)),
                                                         "", "", res.Right.k, res.Left.k, "", "", "", "0.##")

                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}{2}({4}{2}{5}){6}{2}{7}", V("V", "Rd,c"), V("C", "Rd,c"), Dot,
                                                "k", V("ρ", "l"),
                                                V("f", "ck"), T("1/3"),
                                                V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index)), "", "",
                                                res.Right.VRdc, res.Left.VRdc, String.Concat(locAppMeasureUnit.PointloadUnit.Symbol, _perBeff),
                                                                             "", "", "0.##")

                ' Utilisation ratio computed at print time. A zero VRdc gives Infinity, or NaN
                ' when VEdc is also 0, and ValueOrDash prints either as "-". For example, 120 / 0
                ' prints "-".
                Call PrintValueLine(g, String.Format("{0} / {1}", V("V", "Ed,c"), V("V", "Rd,c")), "", "",
                                                     res.Right.VEdc / res.Right.VRdc,
                                                     res.Left.VEdc / res.Left.VRdc, "", "", "", "0.##")

                ' For single support only the right side decides. For two-sided support, either
                ' side needing reinforcement continues the printout. Otherwise a notice is printed
                ' between two rules, and Exit Sub skips the rest, including the Reinforcement
                ' heading.
                If Not (res.Right.IsReinforcementNessessary Or (_t2Support And res.Left.IsReinforcementNessessary)) Then

                    .OutTextRow()
                    .LineRow(g)
                    PageFrame.OutTextRowf(g, RessInput.shearReinforcementNotRequired)
                    .LineRow(g)

                    Exit Sub

                End If


                ' The c factor is printed with exactly one decimal ("0.0"), unlike the "0.##" used
                ' elsewhere.
                Call PrintValueLine(g, "c", "", "", res.Right.c, res.Left.c, "", "", "", "0.0")

                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}{2}{4}{5}{2}{6}", V("V", "Rd,cc"),
                                                          "c", Dot, 0.48,
                                                          V("f", "ck"), T("1/3"),
                                                          V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index)),
                                                          "", "", res.Right.VRdcc, res.Left.VRdcc,
                                                          String.Concat(locAppMeasureUnit.PointloadUnit.Symbol, _perBeff), "", "", "0.##")


                ' This label uses the cot θ name without an index. The HDB-S variant on the next
                ' row takes "HDB-S" as its index.
                Call PrintValueLine(g, String.Format("{0} = {1} / (1 - {2}/{3})",
                                                          _varNameService.Items("HDBS.Material.CotTheta").Name,
                                                           1.2, V("V", "Rd,cc"),
                                                       V(_varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index)),
                                                          "", "", res.Right.cotTheta, res.Left.cotTheta, "", "", "", "0.##")

                ' The numeric literals appear only in the label text. The printed values are the
                ' calculated cotThetaHDBS of each side.
                Call PrintValueLine(g, String.Format("{0} = cot[({1} + {2}{3}{4}/{5}){3}{6} - ({7} - {8}{3}{4}/{5})]",
                                                   V(_varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S"),
                                                   0.8, 0.1, Dot,
                                                   V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index),
                                                   V("d", "0"),
                                                  "θ", 2.3, 1.15),
                                                 "", "", res.Right.cotThetaHDBS, res.Left.cotThetaHDBS, "", "", "", "0.##")

                ' The label embeds the right side's V2 formatted "0.##". For two-sided support it
                ' therefore shows only the right value, while the columns show V1 for each side.
                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}; ({3} = {4})", V(S("n"), "1"), 0.75, Dot, V(S("n"), "2"),
                                                     res.Right.V2.ToString("0.##")),
                                                         "", "", res.Right.V1, res.Left.V1, "", "", "", "0.##")

                ' VRdc_max carries the per-width suffix like the other resistances.
                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}{2}{4} / ({5} + {6})", V("V", "Rd,max"), V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index), Dot, V(S("n"), "1"), V("f", "cd"), _varNameService.Items("HDBS.Material.CotTheta").Name, "tan θ"), "", "", res.Right.VRdc_max, res.Left.VRdc_max, String.Concat(locAppMeasureUnit.PointloadUnit.Symbol, _perBeff), "", "", "0.##")

                ' Ratio of maximum shear force to maximum resistance per side. A zero resistance
                ' prints "-" through ValueOrDash.
                Call PrintValueLine(g, String.Format("{0} / {1}", V(_varNameService.Items("DynamicLoads.VEdMax").Name, _varNameService.Items("DynamicLoads.VEdMax").Index), V("V", "Rd, Max")), "", "", res.Right.VEdmax / res.Right.VRdc_max, res.Left.VEdmax / res.Left.VRdc_max, "", "", "", "0.##")

            End If


            .OutTextRow()
            ' Reinforcement heading. It is reached without a result, or when reinforcement is
            ' required.
            .OutTextRowf(g, B(RessInput.Reinforcement))

            ' Each result block re-checks and re-casts Pos.Results on its own, so every block can
            ' be reordered independently.
            If Pos.Results IsNot Nothing Then

                res = CType(Pos.Results, EC2CalculationResultHDBS)

                ' Required reinforcement per area, in the surface unit followed by "/m²".
                Call PrintValueLine(g, String.Format("{0} = {1} / ({2}{3}{4}{3}{5})",
                                                      V(_varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index),
                                                      V(_varNameService.Items("DynamicLoads.VEdMax").Name, _varNameService.Items("DynamicLoads.VEdMax").Index),
                                                      V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index),
                                                       Dot, V("f", "yd"),
                                                      V(_varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S")),
                                                      "", "", res.Right.a_sw_req, res.Left.a_sw_req,
                                                      String.Concat(locAppMeasureUnit.AsSurfaceUnit.Symbol, "/m²"), "", "", "0.##")

                ' The Ext variant prints "-" and drops the unit when a spacing is 0 or negative,
                ' for example sa = 0 shows "-" instead of 0 with a unit.
                Call PrintValueLineExt(g, String.Format("{0}", V(_varNameService.Items("HDBS.AnchorConfig.Sa").Name, _varNameService.Items("HDBS.AnchorConfig.Sa").Index)), "", "", res.Right.sa, res.Left.sa, locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")

                Call PrintValueLineExt(g, String.Format("{0}", V(_varNameService.Items("HDBS.AnchorConfig.Sb").Name, _varNameService.Items("HDBS.AnchorConfig.Sb").Index)), "", "", res.Right.sb, res.Left.sb, locAppMeasureUnit.MainLinearUnit.Symbol, "", "", "0.##")

            End If


            ' The blank row and rule are printed whether or not a result exists.
            .OutTextRow()
            .LineRow(g)


            If Pos.Results IsNot Nothing Then

                Dim tmp = CType(Pos.Results, EC2CalculationResultHDBS)

                ' Builds "TypeChosen RightSide: count x [elements]". For single support the side
                ' label is an empty string, which leaves a double space.
                Dim str As String = String.Format("{0} {1}: {2} x [{3}]",
                                                RessInput.TypeChosen, IIf(_t2Support, RessInput.RightSide, ""),
                                               tmp.Right.SumElementsCount,
                                                tmp.Right.SumElements)

                ' SplitDescription wraps the text at the "+" separators, so a long element list
                ' spreads over several rows within the page width.
                Dim DescRIGHT As List(Of String) = SplitDescription(g, str)

                For Each line As String In DescRIGHT
                    .OutTextRowf(g, B(line))
                Next

                ' The left selection line is printed only for two-sided support.
                If _t2Support Then
                    str = String.Format("{0} {1}: {2} x [{3}]",
                                               RessInput.TypeChosen, IIf(_t2Support, RessInput.LeftSide, ""),
                                              tmp.Left.SumElementsCount,
                                               tmp.Left.SumElements)

                    Dim DescLeft As List(Of String) = SplitDescription(g, str)

                    For Each line As String In DescLeft
                        .OutTextRowf(g, B(line))
                    Next
                End If

            End If

            ' The rule closes the chosen-type block, with or without a result.
            .LineRow(g)

            If Pos.Results IsNot Nothing Then

                Dim tmp = CType(Pos.Results, EC2CalculationResultHDBS)

                ' Provided reinforcement per side, in the same unit as the required value, so the
                ' ratio below compares like with like.
                Call PrintValueLine(g, String.Format("{0}", V("a", "sw,prov")), "", "", tmp.Right.a_sw_prov,
                                                tmp.Left.a_sw_prov,
                                                String.Concat(locAppMeasureUnit.AsSurfaceUnit.Symbol, "/m²"), "", "", "0.##")

                ' A zero provided reinforcement gives Infinity or NaN, which prints as "-".
                Call PrintValueLine(g, String.Format("{0} / {1}", V(_varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Name, _varNameService.Items("HDBS.Loads.RequiredShearReinforcement").Index), V("a", "sw,prov")), "", "",
                                                    tmp.Right.a_sw_req / tmp.Right.a_sw_prov,
                                                    tmp.Left.a_sw_req / tmp.Left.a_sw_prov, "", "", "", "0.##")

                ' Steel resistance per effective width, built from the provided reinforcement.
                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}{2}{4}{2}{5}", V("V", "Rd,s"),
                                                V("a", "sw,prov"), Dot, V(_varNameService.Items("HDBS.Slab.Z").Name, _varNameService.Items("HDBS.Slab.Z").Index),
                                                 V("f", "yd"),
                                                 V(_varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S")), "", "",
                                                    tmp.Right.VRds, tmp.Left.VRds,
                                                    String.Concat(locAppMeasureUnit.PointloadUnit.Symbol, _perBeff), "", "", "0.##")


                ' Design shear force over steel resistance. A zero resistance prints "-".
                Call PrintValueLine(g, String.Format("{0} / {1}", V("V", "Ed,c"), V("V", "Rd,s")), "", "",
                                                  tmp.Right.VEdc / tmp.Right.VRds, tmp.Left.VEdc / tmp.Left.VRds, "", "", "", "0.##")


                .OutTextRow()
                ' The explanation may wrap, so the multi-row output is used before the additional
                ' tension reinforcement row.
                .OutTextMultiRowf(g, RessInput.AdditionalRequiredShearReinforcementDueToShearForce)


                ' AsVd uses the surface unit followed by the per-width suffix, not "/m²".
                Call PrintValueLine(g, String.Format("{0} = {1}{2}{3}{2}{4} / {5}", V("A", "s,td"), 0.5, Dot,
                                                    V(_varNameService.Items("HDBS.Loads.VEd").Name, _varNameService.Items("HDBS.Loads.VEd").Index), V(_varNameService.Items("HDBS.Material.CotTheta").Name, "HDB-S"), V("f", "yd")),
                                                     "", "", tmp.Right.AsVd, tmp.Left.AsVd,
                                                     String.Concat(locAppMeasureUnit.AsSurfaceUnit.Symbol, _perBeff), "", "", "0.##")

                ' The anchorage note is printed in a 6-point font. The frame font is restored
                ' before the temporary font is disposed.
                Using fontSmaller As Font = New Font(.Font.Name, 6)
                    Dim tempFont As Font = .Font
                    .Font = fontSmaller

                    .OutTextRowf(g, T(RessInput.EndAnchorageProofOfBendTensileReinforcement, tabIndent))

                    .Font = tempFont
                End Using

            End If



        End With


    End Sub

    ''' <summary>
    ''' Returns "-" for NaN or positive or negative Infinity, so failed ratios never print as raw
    ''' special values. Otherwise it formats with the given pattern, or with the default ToString
    ''' when the pattern is empty. Both use the current culture; for example, 1.456 with "0.##"
    ''' gives 1.46.
    ''' </summary>
    Protected Function ValueOrDash(ByVal value As Double, Optional ByVal format As String = "") As String


        If Double.IsNaN(value) Or Double.IsInfinity(value) Then
            Return "-"
        Else
            If format.Length > 0 Then
                Return value.ToString(format)
            Else
                Return value.ToString()
            End If
        End If

    End Function


#Region " PrintValueLines - Formated Lines for all printing functions of the different parts "
    ''' <summary>
    ''' Writes one value row: the description at tabIndent, the variable name at tabVarName with its
    ''' index in a BOT marker, then "=" at tabEquals followed by the value and unit. For two-sided
    ''' support, leftValue goes in the first column and rightValue at tabValue2 with the same unit.
    ''' For single support, leftValue is ignored.
    ''' </summary>
    Protected Overloads Sub PrintValueLine(ByVal g As Graphics, ByVal description As String, ByVal varName As String, ByVal varIndex As String, ByVal rightValue As Double, ByVal leftValue As Double,
                                             ByVal unit As String, Optional ByVal varName2 As String = "", Optional ByVal varIndex2 As String = "", Optional ByVal format As String = "0.##")

        If _t2Support Then
            'While tab Equals (_WithEqualSign) isn't defined (tab = 20) 2-Sachen in einer Zeile are not working
            'e.g. (Va || Ea (varName || varName2))
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                ' Two-name form, used when varName2 and varIndex2 are both non-empty and varName2
                ' differs from varName. The names are joined with "+". The values skip the format
                ' argument, so 12.3456 prints in full.
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}</TAB/{10}/>{11} {9}",
                                               tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, ValueOrDash(leftValue),
                                               unit, tabValue2, ValueOrDash(rightValue)))

            Else
                ' Standard form. A call that passes the same name twice, like the LineA row, lands
                ' here and keeps its format.
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}</TAB/{8}/>{9} {7}",
                                    tabIndent, description, tabVarName, varName, varIndex, tabEquals, ValueOrDash(leftValue, format),
                                   unit, tabValue2, ValueOrDash(rightValue, format)))
            End If
        Else
            ' For single support the same two-name rule applies, but only rightValue is printed.
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}",
                                             tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, ValueOrDash(rightValue), unit))
            Else
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}",
                                                       tabIndent, description, tabVarName, varName, varIndex, tabEquals, ValueOrDash(rightValue, format), unit))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Same layout and branching as PrintValueLine, except that any value that is not greater than
    ''' 0 prints "-" and omits its unit. NaN fails the &gt; 0 test and also prints "-". Used for
    ''' spacings, where 0 means none.
    ''' </summary>
    Protected Overloads Sub PrintValueLineExt(ByVal g As Graphics, ByVal description As String, ByVal varName As String, ByVal varIndex As String, ByVal rightValue As Double, ByVal leftValue As Double,
                                             ByVal unit As String, Optional ByVal varName2 As String = "", Optional ByVal varIndex2 As String = "", Optional ByVal format As String = "0.##")

        If _t2Support Then
            'While tab Equals (_WithEqualSign) isn't defined (tab = 20) 2-Sachen in einer Zeile are not working
            'e.g. (Va || Ea (varName || varName2))
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                ' The two-name branch again uses plain ToString rather than the format, for both
                ' columns.
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}</TAB/{10}/>{11} {12}",
                                      tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, IIf(leftValue > 0,
                                                                                                                              leftValue.ToString, "-"), IIf(leftValue > 0, unit, ""), tabValue2,
                                      IIf(rightValue > 0, rightValue.ToString, "-"), IIf(rightValue > 0, unit, "")))

            Else
                ' Each column decides its own dash and unit, so a positive right value next to a
                ' zero left value prints a number with its unit beside a bare "-".
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}</TAB/{8}/>{9} {10}",
                                    tabIndent, description, tabVarName, varName, varIndex, tabEquals, IIf(leftValue > 0,
                                                                                                           leftValue.ToString(format), "-"), IIf(leftValue > 0, unit, ""),
                                    tabValue2, IIf(rightValue > 0, rightValue.ToString(format), "-"), IIf(rightValue > 0, unit, "")))
            End If
        Else
            ' The single-support branches print only rightValue, with the same dash rule.
            If varName2 <> "" And varIndex2 <> "" And varName <> varName2 Then
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/>+{5}</BOT/{6}/></TAB/{7}/>=  {8} {9}",
                                             tabIndent, description, tabVarName, varName, varIndex, varName2, varIndex2, tabEquals, IIf(rightValue > 0,
                                                   rightValue.ToString, "-"), IIf(rightValue > 0, unit, "")))
            Else
                PageFrame.OutTextRowf(g, String.Format("</TAB/{0}/>{1}</TAB/{2}/>{3}</BOT/{4}/></TAB/{5}/>=  {6} {7}",
                                                       tabIndent, description, tabVarName, varName, varIndex, tabEquals, IIf(rightValue > 0, rightValue.ToString(format), "-"),
                                                       IIf(rightValue > 0, unit, "")))
            End If
        End If


    End Sub
#End Region


    ''' <summary>
    ''' Returns the lever-arm formula only for the blanket lever arm (DMinus10); otherwise it returns an
    ''' empty string and the label stands alone. Example: d = 200 and c = 30 gives min(180;
    ''' max(140; 140)) = 140.
    ''' </summary>
    Private Function getZFormula() As String

        ' Any input option other than DMinus10 returns empty, so the lever-arm label is printed
        ' without a formula.
        If Not Pos.GeometryS.Slab.InputOptions.Equals(ESlabInputOption.DMinus10) Then
            Return String.Empty
        Else

            ' Cast-in-situ and prefabricated slabs use the upper cover for one-sided support and the lower
            ' cover for two-sided support. Every other slab type takes the opposite cover.
            Dim [ctype] As String = IIf(Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Or Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab, "HDBS.Slab.Co", "HDBS.Slab.Cu").ToString

            If Pos.Common.SupportType = ESupportType.IntermediatesSupports Then
                [ctype] = IIf(Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Or Pos.GeometryS.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab, "HDBS.Slab.Cu", "HDBS.Slab.Co").ToString()
            End If

            ' Builds the formula text from the literals and the D and cover variable names. The
            ' cover key is the one chosen above. The numbers are formatted with the current
            ' culture, so the decimal separator can be a comma.
            Return String.Format(" = min({0}{1}; max({1}-{2}{3}; {1}-{3}- {4}))",
                 0.9, V(_varNameService.Items("HDBS.Slab.D").Name, _varNameService.Items("HDBS.Slab.D").Index),
                 2, V(_varNameService.Items([ctype]).Name, _varNameService.Items([ctype]).Index),
                 30)
        End If
    End Function

    ''' <summary>
    ''' Wraps a "+"-separated description into lines that fit the client width. Pieces are joined
    ''' greedily with " + ". When adding the next piece would be too wide, the pending line is
    ''' emitted with a trailing " + " and the piece starts a new line. For example, "T: 2 x [A + B]"
    ''' splits into "T: 2 x [A " and " B]".
    ''' </summary>
    Private Function SplitDescription(ByVal g As Graphics, ByVal description As String) As List(Of String)
        Dim result As New List(Of String)
        Dim splitString As String() = description.Split("+"c)
        Dim line As String = ""
        For Each str As String In splitString

            ' The candidate line is measured with the frame's current font, so a font change
            ' before the call changes where lines break.
            If g.MeasureString(line & " + " & str, PageFrame.Font).Width > PageFrame.ClientBound.Width Then
                result.Add(line & " + ")
                line = str.Trim
            Else
                If line.Length > 0 Then
                    line = line & " + " & str.Trim
                Else
                    line &= str.Trim
                End If
            End If

            ' After the last piece the pending line is added, so the final partial line is not
            ' lost.
            If Array.IndexOf(splitString, str) = splitString.Count - 1 Then
                result.Add(line)
            End If

        Next

        ' A description without "+" is a single piece, which normally comes back as a one-element
        ' list.
        Return result

    End Function

End Class
