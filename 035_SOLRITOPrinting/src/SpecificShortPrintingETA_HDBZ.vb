' Renders the header, calculation summary and reinforcement block of a short punching shear report
' onto a Graphics, writing row by row through the inherited page frame. GetStaticResults is the
' one source of static results for every printing method: it takes Pos.Results either directly as
' IETAResults, or as the StaticResults of an IETADResults. PrintCalculation stops at the first
' failing check. It checks a too-high reinforcement ratio, then PrintRoh_LT_MinRoh, then the inner
' control perimeter, and ends with a no-reinforcement note, a failure note, or the outer perimeter
' and chosen elements. Dynamic comparison lines appear only when the results report dynamics as
' calculated.
Imports HdbZ.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports System.Drawing
Imports System.Reflection

<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9", "ETA, ETAFR, ETAIT, ETANL, ETAPL, ETAES", False, EPrintingCategory.HDB_Z)>
Public Class SpecificShortPrintingETA_HDBZ
    Inherits SpecificShortPrintingETA

#Region "Public Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Returns Nothing when Pos or its results are missing, or when the results are of neither
    ''' interface, so callers must type-test the returned value before using it.
    ''' </summary>
    Protected Function GetStaticResults() As IETAResults
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso
            TypeOf Pos.Results Is IETAResults Then

            Return Pos.Results

        ElseIf Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso
            TypeOf Pos.Results Is IETADResults Then

            Return CType(Pos.Results, IETADResults).StaticResults

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only IETADResults carry seismic results; a plain IETAResults yields Nothing here.
    ''' </summary>
    Protected Function GetSeismicResults() As IETAResults

        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso
            TypeOf Pos.Results Is IETADResults Then

            Return CType(Pos.Results, IETADResults).SeismicResults

        End If

        Return Nothing

    End Function

    Public Overrides Sub PrintHeader(ByVal g As Graphics, ByVal Page As Integer)

        ' The design code is refreshed from the service on every header print, before any header
        ' text is built.
        DesignCode = CType(DesignCodeService, SellaVia.Common.IDesignCodeService).Code

        ' Requires the entry assembly to carry an AssemblyDescriptionAttribute, because the first
        ' element of the attribute array is read without a length check; its description fills the
        ' version placeholder in the header text.
        Dim strHDBversion As String = CType(System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)(0), AssemblyDescriptionAttribute).Description

        With _PageFrame

            .OutTextMultiRowf(g, My.Resources.HeaderRessource.DalnonoHDBZPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA220360AndMeldatorDeclarationOfPerformanceH09220360)


            Dim strHeader As String = String.Format(My.Resources.HeaderRessource.DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2AndTheSupplementaryRegulationsOfEOTATR079, strHDBversion) & " "
            ' Plain "ETA" adds no suffix, ETAD, ETAA and ETAPL append a permit text from
            ' resources, and the other listed codes append a country tag; any other code stops
            ' printing with an exception.
            Select Case Pos.Common.DesignCode
                Case "ETA"
                Case "ETAD"
                    strHeader &= My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_D
                Case "ETAA"
                    strHeader &= My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_A
                Case "ETAPL"
                    strHeader &= My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_PL
                Case "ETAFR"
                    strHeader &= "(France)"
                Case "ETAIT"
                    strHeader &= "(Italy)"
                Case "ETANL"
                    strHeader &= "(NL)"
                Case "ETAES"
                    strHeader &= "(Spain)"
                Case Else
                    Throw New NotImplementedException(String.Format("The DesignCode {0} is not supported.", Pos.Common.DesignCode))
            End Select

            .OutTextMultiRowf(g, strHeader)
            .OutTextRow()
            ' A temporary 6-point font in the frame's face is used for the note. The previous font
            ' is restored inside the Using block so the frame never holds the font after it is
            ' disposed.
            Using font As New Drawing.Font(.Font.Name, 6)
                Dim previousFont As Drawing.Font = .Font
                .Font = font
                .OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply)

                If (Pos.Results IsNot Nothing) AndAlso
                   TypeOf GetStaticResults() Is IETAResults Then

                    ' A special construction adds a boxed note below the small-print text, and
                    ' turns on the watermark.
                    If GetStaticResults.IsSpecialConstruction = True Then DrawSpecialConstructionBox(g, Page)
                End If

                .Font = previousFont


            End Using
            .OutTextRow()
        End With

    End Sub

    Private Sub DrawSpecialConstructionBox(ByVal g As Graphics, ByVal Page As Integer)
        Dim cRowHeightAdd = 7
        ' The box starts 4 units above the current row position, is inset by 1 on each side, and
        ' is 7 units high.
        Dim specialAreaRect As Drawing.Rectangle = New Drawing.Rectangle(_PageFrame.ClientBound.Left + 1, _PageFrame.Current.Y - 4, _PageFrame.ClientBound.Width - 2, cRowHeightAdd)
        Dim currentY As Double = _PageFrame.Current.Y
        ' The box is drawn only when the current row falls on the page being rendered. The row
        ' position still advances below regardless of the page, so the rows after it land in the
        ' same place on every pass.
        If PageFrame.Page = PageFrame.PageOfRow(PageFrame.Row) Then
            Using doublethick As New System.Drawing.Pen(System.Drawing.Brushes.Gray, 0.5)
                g.DrawRectangle(doublethick, specialAreaRect)

                Dim rec As System.Drawing.Rectangle = New Drawing.Rectangle(specialAreaRect.X + 2, specialAreaRect.Y + 2, specialAreaRect.Width - 4, specialAreaRect.Height - 4)

                Dim strSpecialConstruction = String.Format("{0} ({1})", My.Resources.HeaderRessource.SpecialConstruction, "technical.support@company.example")

                g.DrawString(strSpecialConstruction, New Drawing.Font(_PageFrame.Font.Name, 6), Drawing.Brushes.Black, rec)
            End Using

            ' The watermark text is set only if no watermark is visible yet, so an existing
            ' watermark is never replaced.
            If _PageFrame.WaterMarkVisible = False Then
                _PageFrame.WaterMarkVisible = True
                _PageFrame.WaterMarkText = My.Resources.Resources.CheckDeliverability
            End If
        End If
        ' Moves the current row below the box by its height plus one row height, measured from the
        ' Y captured before drawing.
        _PageFrame.SetRowAtCurrentY(currentY + specialAreaRect.Height + _PageFrame.HeightRow)

    End Sub

    Public Overrides Sub PrintCalculation(ByVal g As Graphics, ByVal Page As Integer)

        If (Pos.Results IsNot Nothing) AndAlso
                    TypeOf GetStaticResults() Is IETAResults Then
            Dim res As IETAResults = GetStaticResults()

            Dim strValue As String, strUnit As String

            With _PageFrame

                ' MaxRho is rounded to two decimals before the comparison, and Rho is lowered by
                ' 0.0001. For example, MaxRho 1.504 rounds to 1.50, so Rho 1.50 passes but Rho
                ' 1.51 fails, because 1.50 < 1.5099.
                If System.Math.Round(res.MaxRho, 2) < res.Rho - 0.0001 Then
                    .OutTextRow()
                    .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, res.Rho, res.MaxRho))

                    .OutTextRow()
                    .LineRow(g)

                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                ElseIf Not PrintRoh_LT_MinRoh(g, res) Then

                    .OutTextRow()
                    .OutTextRowf(g, B(String.Format("{0} {1}", My.Resources.InputRessource.Results, My.Resources.InputRessource.AtTheControlPerimeter)))

                    strValue = res.InnerPerimeter.u1.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                    strUnit = locAppMeasureUnit.MainLinearUnit.Symbol
                    ' Ground slabs and single foundations label the perimeter without the index 1.
                    If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
                        PrintLine(g, My.Resources.InputRessource.LengthOfPerimeter, "u", "", strValue, strUnit)
                    Else
                        PrintLine(g, My.Resources.InputRessource.LengthOfPerimeter, "u", "1", strValue, strUnit)
                    End If

                    ' The printed design action is VEd in the point-load unit multiplied by
                    ' BetaFactor. The same product is compared with VRdmax further down.
                    strValue = (Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * res.BetaFactor).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                    strUnit = locAppMeasureUnit.PointloadUnit.Symbol
                    PrintLine(g, My.Resources.InputRessource.DesignActionEffect, "ß" & Dot & locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, strValue, strUnit)

                    strValue = res.InnerPerimeter.VRdcAddDeltaVEd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                    PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, "V", "Rd,c", strValue, locAppMeasureUnit.PointloadUnit.Symbol)

                    strValue = res.InnerPerimeter.VRdmax.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                    PrintLine(g, My.Resources.InputRessource.MaximumLoad, "V", "Rd,max", strValue, locAppMeasureUnit.PointloadUnit.Symbol)

                    If res.IsDynamicsCalculated Then
                        PrintDynLoadUCrit(g, res)
                    End If

                    .OutTextRow()

                    ' No reinforcement is needed only when the results say so and report no error,
                    ' with ErrorID 0.
                    If res.IsReinforcementRequired = False And res.ErrorID = 0 Then

                        .LineRow(g)
                        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                        .LineRow(g)

                    ElseIf Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * res.BetaFactor > res.InnerPerimeter.VRdmax Or res.ErrorID <> 0 Then

                        .OutTextRow()
                        .LineRow(g)
                        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                        .LineRow(g)

                        Exit Sub
                    Else

                        .OutTextRowf(g, B(String.Format("{0} {1}", My.Resources.InputRessource.Results, My.Resources.InputRessource.AtTheOuterPerimeter)))

                        ' When no outer perimeter proof is needed, a single note replaces the rail
                        ' length, perimeter length and outer resistance lines.
                        If res.IsUaRequired = True Then

                            strValue = res.OuterPerimeter.LsReq.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " & res.OuterPerimeter.LsAvailable.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                            strUnit = locAppMeasureUnit.MainLinearUnit.Symbol
                            PrintLine(g, My.Resources.InputRessource.LengthOfRail & " (" & My.Resources.InputRessource.Required & " / " & My.Resources.InputRessource.Available & ")", "l", "s", strValue, strUnit)

                            strValue = res.OuterPerimeter.UReq.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " & res.OuterPerimeter.UAvailable.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                            PrintLine(g, My.Resources.InputRessource.LengthOfPerimeter & " (" & My.Resources.InputRessource.Required & " / " & My.Resources.InputRessource.Available & ")", "u", "out", strValue, strUnit)


                            strValue = res.OuterPerimeter.VRdc_aAddDeltaVEd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                            PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, "V", "Rd,c,out", strValue, locAppMeasureUnit.PointloadUnit.Symbol)

                        Else
                            .OutTextRow(g, My.Resources.InputRessource.NoProofOutsideRequired)
                        End If

                        If res.IsDynamicsCalculated Then
                            PrintDynLoadUA(g, res)
                        End If

                        .OutTextRow()
                        ' Runs only on the path where shear reinforcement is required and the
                        ' inner checks pass.
                        PrintElements(g, res)
                    End If

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Declared Shadows, so calls from this class reach this version and not the base member of the
    ''' same name. Requires at least one element in the arrangement, because the name is read from
    ''' the first element.
    ''' </summary>
    Protected Shadows Sub PrintElements(ByRef g As Graphics, ByVal results As IETAResults)

        _PageFrame.OutTextRowf(g, String.Format("{0}:", My.Resources.InputRessource.TypeChosen), False)
        Dim description = String.Format("{0} x {1}", results.Arrangement.Elements.Count.ToString(), results.Arrangement.Elements(0).Element.Name)

        Dim descriptionSize = g.MeasureString(description, PageFrame.Font)
        ' The description starts at the description tab but is pulled left so it ends at the right
        ' client edge. With left 20, tab 80, right 190 and a width of 50, x is min(100, 140) =
        ' 100. A width of 100 gives min(100, 90) = 90.
        PageFrame.OutTextRowf(g, System.Math.Min(PageFrame.ClientBound.Left + tabDescription, PageFrame.ClientBound.Right - descriptionSize.Width), PageFrame.Row, description)

    End Sub

    Protected Overrides Function PrintRoh_LT_MinRoh_NA9_3_1_1(ByVal g As Graphics, ByVal results As IReinforcementRatioResult) As Boolean

        ' The results must be IETAResults: TryCast gives Nothing otherwise, and the next line
        ' reads from it.
        Dim res As IETAResults = TryCast(results, IETAResults)

        ' The same two-decimal rounding and 0.0001 tolerance as the maximum-ratio check apply here
        ' in the other direction. A minimum of 0.504 rounds to 0.50, which exceeds Rho 0.48 +
        ' 0.0001.
        If System.Math.Round(res.MinRho_NA9_3_1_1, 2) > results.Rho + 0.0001 Then

            With _PageFrame
                .OutTextRow()
                ' The ratio in percent times the mean depth in cm gives the minimum area in cm²
                ' per metre, for example 0.5 × 20 = 10 cm²/m. The literal backslash-n pairs in the
                ' resource text are turned into separators and split, so each part prints on its
                ' own row.
                Dim lines = String.Format(My.Resources.InputRessource.ForCoveringMminimumReinforementNA9_3_1_1, res.MinRho_NA9_3_1_1, res.MinRho_NA9_3_1_1 * (Pos.Geometry.Slab.dm.Value(Linear.cm)), res.MinRho_NA9_3_1_1, res.MinRho_NA9_3_1_1 * (Pos.Geometry.Slab.dm.Value(Linear.cm)), "cm²/m").Replace("\n", "|").Split("|")
                For index = 0 To lines.Length - 1
                    .OutTextRowf(g, lines(index))
                Next


                .OutTextRow()
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
            End With

            ' True tells the caller that the failure block has already been printed.
            Return True

        End If

        Return False

    End Function

    Protected Sub PrintDynLoadUA(ByRef g As Graphics, ByRef results As IETAResults)

        Dim strEval As Char

        ' Both values are rounded to two decimals before subtracting, so the sign matches the
        ' printed figures. The outer rounding removes floating residue: 0.674 and 0.671 both print
        ' as 0.67 and give "=".
        Dim comp As Double = System.Math.Round(System.Math.Round(results.DynUaValue1, 2) - System.Math.Round(results.DynUaValue2, 2), 2)

        Select Case True
            Case comp < 0 : strEval = "<"c
            Case comp > 0 : strEval = ">"c
            Case Else : strEval = "="c
        End Select

        Dim strLeft As String = _
                                "</sym/b/></bot/dyn, red/>" & Dot & "V</bot/Ed,max/> / V</bot/Rd,c,out/> = " & results.DynUaValue1.ToString("0.00")
        ' The right side shows the value together with the limit formula min{0.5 +
        ' 0.45·β·VEd,min/VRd,c,out; 0.9} as text. The constants go through Format so they use the
        ' current culture's decimal separator.
        Dim strright As String = _
                                    results.DynUaValue2.ToString("0.00") & _
                                    " = </ITA/min/> { " & Format(0.5, "0.0") & " + " & Format(0.45, "0.00") & Dot & "</sym/b/></bot/dyn, red/>" & _
                                    Dot & "V</bot/Ed,min/> / V</bot/Rd,c,out/> ; " & Format(0.9, "0.0") & " }"

        PrintLine(g, strLeft, strEval, strright)

    End Sub

    ''' <summary>
    ''' Mirrors PrintDynLoadUA for the inner control perimeter, with VRd,c in place of VRd,c,out and
    ''' no reduced-dynamic subscript on β.
    ''' </summary>
    Protected Sub PrintDynLoadUCrit(ByRef g As Graphics, ByRef results As IETAResults)

        Dim strEval As Char

        Dim comp As Double = System.Math.Round(System.Math.Round(results.DynUCritValue1, 2) - System.Math.Round(results.DynUCritValue2, 2), 2)

        Select Case True
            Case comp < 0 : strEval = "<"c
            Case comp > 0 : strEval = ">"c
            Case Else : strEval = "="c
        End Select

        Dim strLeft As String = _
                                "</sym/b/>" & Dot & "V</bot/Ed,max/>/V</bot/Rd,c/> = " & results.DynUCritValue1.ToString("0.00")
        Dim strRight As String = _
                                    results.DynUCritValue2.ToString("0.00") & _
                                    " = </ITA/min/> { " & Format(0.5, "0.0") & " + " & Format(0.45, "0.00") & Dot & "</sym/b/>" & _
                                    Dot & "V</bot/Ed,min/> / V</bot/Rd,c/> ; " & Format(0.9, "0.0") & " }"

        PrintLine(g, strLeft, strEval, strRight)

    End Sub

    Protected Overrides Sub PrintReinforcement(ByRef g As Graphics)

        Dim res = GetStaticResults()

        Dim strValue As String, strUnit As String, strEval As String
        ' Compares at two decimals and returns the operator padded with spaces. The operator sits
        ' between the provided ratio and MaxRho in the ratio line of every input option.
        Dim fnEval As Func(Of Double, Double, String) = Function(value1 As Double, value2 As Double) As String

                                                            Select Case True
                                                                Case System.Math.Round(value1, 2) < System.Math.Round(value2, 2) : Return " < "
                                                                Case System.Math.Round(value1, 2) > System.Math.Round(value2, 2) : Return " > "
                                                                Case Else : Return " = "
                                                            End Select

                                                        End Function

        ' Each case casts RhoProvider to the concrete type for the chosen input option. The option
        ' index and the provider type must agree, or the cast throws.
        Select Case Pos.Geometry.Slab.ReinforcementInputOptionIndex
            Case EInputOptionsReinforcement.Area
                strValue = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asX(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                strUnit = locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m"
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asX").Name, locVarNameService.Items("reinfArea.asX").Index, strValue, strUnit & " " & strEval)

                strValue = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asY(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asY").Name, locVarNameService.Items("reinfArea.asY").Index, strValue, strUnit & " " & strEval)

                strValue = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                strUnit = "%"
                strUnit &= fnEval(Pos.Geometry.Slab.RhoProvider.GetRoh, res.MaxRho) & F(res.MaxRho, "0.00") & " %"

                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, strValue, strUnit)


            Case EInputOptionsReinforcement.barCountAndDiameter
                ' The bar count and the diameter are joined with a symbol markup tag. The unit
                ' stays empty, so only the ratio note follows the value.
                strValue = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarCountX.ToString & " </SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                strUnit = String.Empty
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.CountXY & " x " & My.Resources.InputRessource.DiameterXY & " " & My.Resources.InputRessource.InTheXDirection, String.Empty, String.Empty, strValue, strUnit & " " & strEval)

                strValue = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarcountY.ToString & " </SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.CountXY & " x " & My.Resources.InputRessource.DiameterXY & " " & My.Resources.InputRessource.InTheYDirection, String.Empty, String.Empty, strValue, strUnit & " " & strEval)

                strValue = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                strUnit = "%"
                strUnit &= fnEval(Pos.Geometry.Slab.RhoProvider.GetRoh, res.MaxRho) & F(res.MaxRho, "0.00") & " %"

                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, strValue, strUnit)

            Case EInputOptionsReinforcement.barDistanceAndDiameter

                ' The diameter and bar spacing are printed as a pair, both in the slab linear
                ' unit, whose symbol becomes the unit column.
                strValue = "</SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) & " / " & _
                           CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))

                strUnit = locAppMeasureUnit.SlabLinearUnit.Symbol
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.DiameterXY & " / " & My.Resources.InputRessource.DistanceXY, String.Empty, String.Empty, strValue, strUnit & " " & strEval)

                strValue = "</SYM/#198/>" & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) & " / " & _
                           CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                strEval = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") & " %" & ")"
                PrintLine(g, My.Resources.InputRessource.DiameterXY & " / " & My.Resources.InputRessource.DistanceXY, String.Empty, String.Empty, strValue, strUnit & " " & strEval)

                strValue = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
                strUnit = "%"
                strUnit &= fnEval(Pos.Geometry.Slab.RhoProvider.GetRoh, res.MaxRho) & F(res.MaxRho, "0.00") & " %"

                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, strValue, strUnit)

            Case EInputOptionsReinforcement.Ratio
                strValue = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple).Rho.ToString("0.0##")
                ' With only a ratio given, both directions get the same area: GetRohX times the
                ' mean depth in cm, converted from cm² to the chosen surface unit, per metre.
                strEval = "(" & locVarNameService.Items("reinfArea.asX").Name & "</bot/" & locVarNameService.Items("reinfArea.asX").Index & "/> = " & locVarNameService.Items("reinfArea.asY").Name & "</bot/" & locVarNameService.Items("reinfArea.asY").Index & "/> = " & F(MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Convert(Pos.Geometry.Slab.RhoProvider.GetRohX * (Pos.Geometry.Slab.dm.Value(Linear.cm)), Surface.cm2, locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit)) & " " & locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m" & ")"
                strUnit = "%"
                ' The placeholders fill in this order: label, then tab stops at the variable and
                ' "=" columns, then the variable name and index, then the value with its area
                ' note, then the operator against MaxRho and MaxRho itself.
                _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/> ({8}{9} %)</TAB/{1}/>=</TAB/{2}/>{6} {7}",
                                  tabDescription, tabVarname, ar, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, strValue, strUnit & " " & strEval, fnEval(Pos.Geometry.Slab.RhoProvider.GetRoh, res.MaxRho), res.MaxRho.ToString("0.0##")))

        End Select


        ' Shear slenderness is printed only for single foundations, and only when static results
        ' exist.
        If Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation AndAlso res IsNot Nothing Then

            PrintLine(g, My.Resources.InputRessource.ShearSlenderness, "a</BOT+SYM/l/>/d", String.Empty, res.ShearSlenderness.ToString("0.0#"), "")

        End If

    End Sub

#End Region

End Class
