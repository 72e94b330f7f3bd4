' Produces the short printed report of a punching shear design for the ETA design codes by
' overriding the header, slab, load, column, reinforcement, material and calculation sections of
' SpecificShortPrintingEC2. Input values come from Pos. Sections that need results get them
' through GetStaticResults, which unwraps either a plain ETA result or the static part of a
' combined ETAD result. PrintCalculation runs a fixed chain of checks: ratio too high, ratio too
' low, inner perimeter, then either a no-reinforcement verdict, a failed-proof verdict, or the
' outer perimeter and reinforcement rows. Each failing check prints a ruled "not realised" message
' and leaves the section, so no rows after it appear. Dynamic load rows are added only when the
' results report that dynamics were calculated.
Imports System.Drawing
Imports SOLRITO.Project
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Results
Imports SellaVia.Measurement

''' <summary>
''' The class takes every section it does not override from SpecificShortPrintingEC2; the members
''' below replace or extend the header, slab, loads, column, reinforcement, material and calculation
''' output.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9", "ETA", False, EPrintingCategory.HDB)>
Public Class SpecificShortPrintingETA
    Inherits SpecificShortPrintingEC2

    ''' <summary>
    ''' Returns the static results whichever result type the position holds: an ETACalculationResult
    ''' comes back as is, an ETADCalculationResult yields its StaticResults, and a missing position,
    ''' missing results or any other type yields Nothing. Callers use Nothing to skip
    ''' result-dependent rows, so keep that contract when adding result types.
    ''' </summary>
    Protected Function GetStaticResults() As ETACalculationResult
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing Then
            If TypeOf Pos.Results Is ETACalculationResult Then
                Return DirectCast(Pos.Results, ETACalculationResult)
            ElseIf TypeOf Pos.Results Is ETADCalculationResult Then
                ' CType gives Nothing when StaticResults is Nothing, but throws
                ' InvalidCastException if StaticResults holds an object that is not an
                ' ETACalculationResult.
                Return CType(CType(Pos.Results, ETADCalculationResult).StaticResults, ETACalculationResult)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only a combined ETADCalculationResult has a seismic part; a plain ETA result or no results
    ''' yields Nothing.
    ''' </summary>
    Protected Function GetSeismicResults() As ETACalculationResult
        If Pos IsNot Nothing AndAlso Pos.Results IsNot Nothing AndAlso TypeOf Pos.Results Is ETADCalculationResult Then
            Return CType(CType(Pos.Results, ETADCalculationResult).SeismicResults, ETACalculationResult)
        End If
        Return Nothing
    End Function

#Region "Preview"

    ''' <summary>
    ''' Builds the page header in three steps: the design code is refreshed from DesignCodeService,
    ''' one of two header variants is printed depending on the results, then a small-print note and
    ''' a blank row close the header.
    ''' </summary>
    Public Overrides Sub PrintHeader(g As System.Drawing.Graphics, Page As Integer)

        ' Refreshes the inherited DesignCode field from the service every time a header is
        ' printed, before any other header output.
        DesignCode = CType(DesignCodeService.Code, DesignCode)

        Dim att() As System.Reflection.AssemblyDescriptionAttribute
        Dim ScrDescription As String

        att = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
        ScrDescription = att(0).Description


        Dim staticRessults As ETACalculationResult

        ' staticRessults stays Nothing when there are no results, which selects PrintHeader_HDB
        ' below.
        If Pos.Results IsNot Nothing AndAlso TypeOf GetStaticResults() Is ETACalculationResult Then
            staticRessults = GetStaticResults()
        End If

        ' A steel shear head in the results switches to PrintHeader_DURA; IsReinforcementRequired
        ' is passed on and decides whether that header also names the second approval.
        If staticRessults IsNot Nothing AndAlso staticRessults.WithSteelShearHead Then
            PrintHeader_DURA(g, Page, staticRessults.IsReinforcementRequired)
        Else
            PrintHeader_HDB(g, Page)
        End If

        With Me._PageFrame
            ' The note is printed at 6 point in the current font family; the original font is
            ' restored before the Using block disposes the temporary one, so the page frame is
            ' never left holding a disposed font.
            Using f = New Font(.Font.Name, 6)
                Dim oriF = .Font
                .Font = f
                .OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply)
                .Font = oriF
            End Using

            .OutTextRow(False)
        End With

    End Sub

    ''' <summary>
    ''' Prints the approval line, then a program line that joins the entry assembly's description
    ''' with a suffix chosen by Pos.Common.DesignCode.
    ''' </summary>
    Private Sub PrintHeader_HDB(g As System.Drawing.Graphics, Page As Integer)
        Dim att() As System.Reflection.AssemblyDescriptionAttribute
        Dim ScrDescription As String
        att = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
        ScrDescription = att(0).Description

        With Me._PageFrame
            .OutTextMultiRowf(g, My.Resources.HeaderRessource.DalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411)
            ' {0} in the resource receives the AssemblyDescription of the entry assembly; the
            ' trailing space separates it from the design-code suffix appended below.
            Dim firstLine As String = String.Format(My.Resources.HeaderRessource.DalnonoCalculationProgramHDBVersion0DesignBasesEUROCODE2AndTheSupplementaryRegulationsOfEOTATR060, ScrDescription) + " "

            ' A design code without a case here throws NotImplementedException, so a new ETA
            ' variant needs its own case before its header can print. ETAFR, ETAIT, ETANL and
            ' ETAES append a literal parenthesised name rather than a resource string.
            Select Case Pos.Common.DesignCode
                Case "ETA"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_EU

                Case "ETANOR"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_NOR

                Case "ETAA"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_A

                Case "ETASWE"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_SWE

                Case "ETAPL"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_PL

                Case "ETAFR"
                    firstLine = firstLine & "(France)"

                Case "ETAIT"
                    firstLine = firstLine & "(Italy)"

                Case "ETANL"
                    firstLine = firstLine & "(NL)"

                Case "ETAES"
                    firstLine = firstLine & "(Spain)"

                Case "ETAD"
                    firstLine = firstLine & My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_D

                Case Else
                    Throw New NotImplementedException($"The DesignCode {Pos.Common.DesignCode} is not supported.")

            End Select

            .OutTextMultiRowf(g, firstLine)
            .OutTextRow(False)
        End With


    End Sub

    ''' <summary>
    ''' Header used when the results include a steel shear head. withHDB carries
    ''' IsReinforcementRequired from PrintHeader: when True both approvals and the chapter text
    ''' share the first line and the supplementary regulations are added to the program line; when
    ''' False the chapter text moves to its own line through vbCrLf.
    ''' </summary>
    Private Sub PrintHeader_DURA(g As System.Drawing.Graphics, Page As Integer, ByVal withHDB As Boolean)
        Dim att() As System.Reflection.AssemblyDescriptionAttribute
        Dim ScrDescription As String
        att = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
        ScrDescription = att(0).Description
        Dim sFirstchapter As String = My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_HDB_D
        Dim firstLine As String = My.Resources.HeaderRessource.DalnonoDURASteelHeadPunchingShearReinforcementInAccordanceWithNationalTechnicalApprovalGeneralConstructionTechniquePermitNoZ155382
        Dim secondLine As String = String.Format(My.Resources.HeaderRessource.DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2, ScrDescription)

        With Me._PageFrame
            If withHDB Then
                firstLine &= " " & My.Resources.HeaderRessource.AndDalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411
                firstLine &= " " & sFirstchapter
                secondLine &= " " & My.Resources.HeaderRessource.AndTheSupplementaryRegulationsOfEOTATR060
            Else
                firstLine &= vbCrLf & sFirstchapter
            End If
            .OutTextMultiRowf(g, firstLine)
            .OutTextMultiRowf(g, secondLine)
            .OutTextRow(False)
        End With

    End Sub

#Region "Print Slab"
    ''' <summary>
    ''' Prints slab thickness h and effective height dm in the main linear unit, each labelled by
    ''' name and index from locVarNameService under its dotted key.
    ''' </summary>
    Protected Overrides Sub PrintSlab(ByRef g As System.Drawing.Graphics)
        Dim sWert As String = Pos.Geometry.Slab.h.Value(locAppMeasureUnit.MainLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        Dim sName As String = locAppMeasureUnit.MainLinearUnit.Symbol
        PrintLine(g, My.Resources.InputRessource.SlabThickness, locVarNameService.Items("Slab.h").Name, locVarNameService.Items("Slab.h").Index, sWert, sName)

        sWert = Pos.Geometry.Slab.dm.Value(locAppMeasureUnit.MainLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        PrintLine(g, My.Resources.InputRessource.EffectiveHeight, locVarNameService.Items("Slab.dm").Name, locVarNameService.Items("Slab.dm").Index, sWert, sName)

        ' Only single foundations have plan dimensions, so LX and LY rows appear for that slab
        ' type alone.
        If Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation Then
            sWert = Pos.Geometry.Slab.SingleFoundationLX(locAppMeasureUnit.MainLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
            sName = locAppMeasureUnit.MainLinearUnit.Symbol
            PrintLine(g, My.Resources.InputRessource.SizeInXDirection, locVarNameService.Items("Slab.LX").Name, locVarNameService.Items("Slab.LX").Index, sWert, sName)
            sWert = Pos.Geometry.Slab.SingleFoundationLY(locAppMeasureUnit.MainLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
            PrintLine(g, My.Resources.InputRessource.SizeInYDirection, locVarNameService.Items("Slab.LY").Name, locVarNameService.Items("Slab.LY").Index, sWert, sName)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Prints the load block in a fixed order: the punching load VEd, the dynamic min/max pair, the
    ''' static and dynamic load increase factors, and for ground slabs and single foundations the
    ''' soil pressure followed by the punching area. The two lambdas are the two ways of printing
    ''' soil pressure and are chosen at the end.
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As System.Drawing.Graphics)

        ' Prints the soil pressure Sigma0 entered by the user, converted to the distributed load
        ' unit.
        Dim PrintFixedLoad10824 = Sub(ByRef graphic As Graphics)

                                      Dim sValue As String = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).
                                                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                                      Dim sUnit As String = locAppMeasureUnit.DistributedloadUnit.Symbol
                                      PrintLine(graphic, My.Resources.InputRessource.SoilPressure, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, sValue, sUnit)

                                  End Sub

        ' Prints the soil pressure computed by the calculation, VEdDivAF, with a legend reading
        ' VEd over LX times LY; with no static results it prints nothing, so an automatic soil
        ' pressure has no row before a calculation has run.
        Dim PrintLinearLoad10805 = Sub(ByRef graphic As Graphics)
                                       If Pos.Results IsNot Nothing AndAlso TypeOf GetStaticResults() Is ETACalculationResult Then
                                           ' VEdDivAF is taken from the results as a number and
                                           ' only formatted here with the distributed load unit's
                                           ' format; no unit conversion is applied.
                                           Dim sValue As String = GetStaticResults.VEdDivAF.
                                               ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                                           Dim sUnit As String = locAppMeasureUnit.DistributedloadUnit.Symbol
                                           Dim legendText = $"{My.Resources.InputRessource.SoilPressure} ({V(locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index)}/({V(locVarNameService.Items("Slab.LX").Name, locVarNameService.Items("Slab.LX").Index)}{Dot}{V(locVarNameService.Items("Slab.LY").Name, locVarNameService.Items("Slab.LY").Index)}))"
                                           PrintLine(graphic, legendText, locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index, sValue, sUnit)
                                       End If
                                   End Sub

        Dim staticRessults = GetStaticResults()
        Dim sWert As String
        Dim sName As String

        sWert = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).
            ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        sName = locAppMeasureUnit.PointloadUnit.Symbol
        PrintLine(g, My.Resources.InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, sWert, sName)
        ' The min/max row needs results with dynamics calculated; it reuses the VEd name and
        ' appends ",dyn" to its index.
        If staticRessults IsNot Nothing AndAlso staticRessults.IsDynamicsCalculated Then
            sWert = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).
                ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & " / " & Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).
                ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
            PrintLine(g, My.Resources.InputRessource.DynLoad & " (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index & ",dyn", sWert, sName)

        End If

        ' Turns the percentage into a multiplier: LoadIncreasePercent 10 gives 1 + 10/100 = 1.10,
        ' printed without a unit.
        sWert = (1 + (Pos.Loads.StaticLoad.LoadIncreasePercent / 100)).ToString("0.00")
        sName = String.Empty
        PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, sWert, sName)

        ' This row is gated by the entered maximum dynamic load in newtons, not by the results, so
        ' it can appear even when no dynamics were calculated; a VEdMax of 0.001 N or less hides
        ' it.
        If Pos.Loads.DynamicLoad.VEdMax(Pointload.N) > 0.001 Then
            sWert = (1 + (Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100)).ToString("0.00")
            sName = String.Empty
            PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, sWert, sName)
        End If

        ' Only ground slabs and single foundations print soil pressure and the punching area.
        ' Other slab types end after the load increase rows.
        If Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.BottomPlate Then
            ' Ground slabs always show the entered soil pressure.
            PrintFixedLoad10824(g)
            PrintPunchingArea(g)
            Exit Sub
        ElseIf Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation Then
            ' Single foundations show the computed soil pressure when Sigma0 is automatic and the
            ' entered value otherwise.
            If Pos.Loads.StaticLoad.IsSigma0Auto Then
                PrintLinearLoad10805(g)
            Else
                PrintFixedLoad10824(g)
            End If
            PrintPunchingArea(g)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Compares the minimum ratio from the ETA results with the provided ratio. The minimum is
    ''' rounded to two decimals and must exceed Rho by more than 0.0001: MinRho 0.504 rounds to
    ''' 0.50, so Rho 0.50 passes (0.50 &gt; 0.5001 is false) and Rho 0.49 fails (0.50 &gt; 0.4901).
    ''' On failure it prints the explanation and the not-realised verdict and returns True, which
    ''' ends PrintCalculation.
    ''' </summary>
    Protected Overridable Function PrintRoh_LT_MinRoh_NA9_3_1_1(g As System.Drawing.Graphics, results As IReinforcementRatioResult) As Boolean
        ' results must be an ETACalculationResult; any other IReinforcementRatioResult makes this
        ' CType throw.
        Dim ETAresults As ETACalculationResult = CType(results, ETACalculationResult)
        If Math.Round(ETAresults.MinRho_NA9_3_1_1, 2) > results.Rho + 0.0001 Then
            With Me._PageFrame
                .OutTextRow(False)
                ' The format receives the minimum ratio in percent and that ratio times dm in cm,
                ' which is an area in cm²/m: 0.5 % at 20 cm gives 0.5/100 × 20 cm × 100 cm/m = 10
                ' cm²/m. VB does not treat "\n" as an escape, so a literal backslash-n in the
                ' resource text becomes a row break once replaced by a pipe and split, as does any
                ' pipe already in the text.
                Dim legendText() = String.Format(My.Resources.InputRessource.ForCoveringMminimumReinforementNA9_3_1_1, ETAresults.MinRho_NA9_3_1_1, ETAresults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm), ETAresults.MinRho_NA9_3_1_1, ETAresults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For i As Integer = 0 To legendText.Length - 1
                    .OutTextRowf(g, legendText(i))
                Next
                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
            End With
            Return True
        End If
        Return False
    End Function

    Protected Overridable Function PrintRoh_LT_MinRoh(g As System.Drawing.Graphics, results As IReinforcementRatioResult) As Boolean
        If PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then
            Return True
        ElseIf Math.Round(results.MinRhoMoments, 2) > results.Rho + 0.0001 Then
            With Me._PageFrame
                ' PrintComment10529 compares the unrounded values, so its explanation rows appear
                ' only when Rho is below MinRhoMoments itself; the verdict below is printed either
                ' way.
                PrintComment10529(g, results)

                .OutTextRow(False)
                .LineRow(g)
                .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                .LineRow(g)
            End With
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Prints the calculation results only when static results exist; without them the section
    ''' stays empty. Each failing check prints a blank row and a ruled not-realised verdict and
    ''' exits, so the order of the checks decides which single failure the report shows.
    ''' </summary>
    Public Overrides Sub PrintCalculation(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)


        Dim staticRessults As ETACalculationResult
        Dim sWert As String, sName As String
        With Me._PageFrame
            If Pos.Results IsNot Nothing AndAlso TypeOf GetStaticResults() Is ETACalculationResult Then
                staticRessults = GetStaticResults()

                ' Rejects a ratio above the maximum: MaxRho is rounded to two decimals and Rho
                ' must exceed it by more than 0.0001, so MaxRho 1.499, rounded to 1.50, accepts
                ' Rho 1.50 but rejects Rho 1.51.
                If Math.Round(staticRessults.MaxRho, 2) < staticRessults.Rho - 0.0001 Then
                    .OutTextRow(False)
                    .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, staticRessults.Rho, staticRessults.MaxRho))
                    .OutTextRow(False)
                    .LineRow(g)
                    .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                    .LineRow(g)
                    Exit Sub
                End If

                ' A minimum-ratio failure has already printed its own verdict when this returns
                ' True.
                If PrintRoh_LT_MinRoh(g, staticRessults) Then
                    Exit Sub
                End If

                .OutTextRow(False)

                .OutTextRowf(g, B($"{My.Resources.InputRessource.Results} {My.Resources.InputRessource.AtTheControlPerimeter}"))

                sWert = staticRessults.InnerPerimeter.u1.
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                sName = locAppMeasureUnit.MainLinearUnit.Symbol
                ' Ground slabs and single foundations label the perimeter "u" with no index.
                ' All other slab types use "u1".
                If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
                    PrintLine(g, My.Resources.InputRessource.LengthOfPerimeter, "u", "", sWert, sName)
                Else
                    PrintLine(g, My.Resources.InputRessource.LengthOfPerimeter, "u", "1", sWert, sName)
                End If


                ' The design action effect is β·VEd: VEd 500 kN with BetaFactor 1.15 prints 575
                ' kN. The same product is compared with VRdMaxHDB further down to decide the
                ' verdict.
                sWert = (Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * staticRessults.BetaFactor).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))

                sName = locAppMeasureUnit.PointloadUnit.Symbol
                PrintLine(g, My.Resources.InputRessource.DesignActionEffect, "ß" & Dot & locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, sWert, sName)

                sWert = staticRessults.InnerPerimeter.VRdcAddDeltaVEd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                sName = locAppMeasureUnit.PointloadUnit.Symbol
                PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, "V", "Rd,c", sWert, sName)

                sWert = staticRessults.VRdMaxHDB.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                sName = locAppMeasureUnit.PointloadUnit.Symbol
                PrintLine(g, My.Resources.InputRessource.MaximumLoad, "V", "Rd,max", sWert, sName)

                ' The dynamic check at the control perimeter is printed only when the results
                ' carry dynamic values.
                If staticRessults.IsDynamicsCalculated Then
                    PrintDynLoadUCrit(g, staticRessults)
                End If

                .OutTextRow(False)
                ' Only "no reinforcement required" together with ErrorID 0 gives the positive
                ' verdict; any error goes to the else branch even when reinforcement is not
                ' required.
                If staticRessults.IsReinforcementRequired = False And staticRessults.ErrorID = 0 Then
                    .LineRow(g)
                    .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
                    .LineRow(g)
                Else
                    ' Fails when β·VEd exceeds VRdMaxHDB or the results carry an error: VEd 500
                    ' kN, β 1.15 and VRdMaxHDB 560 kN give 575 > 560, so the proof is not
                    ' realised.
                    If (Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * staticRessults.BetaFactor > staticRessults.VRdMaxHDB) Or staticRessults.ErrorID <> 0 Then
                        .OutTextRow(False)
                        .LineRow(g)
                        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
                        .LineRow(g)
                        Exit Sub
                    End If
                    .OutTextRowf(g, B($"{My.Resources.InputRessource.Results} {My.Resources.InputRessource.AtTheOuterPerimeter}"))

                    ' When an outer perimeter proof is required, each row pairs the required value
                    ' with the available one as "required / available"; otherwise one row states
                    ' that no outside proof is needed.
                    If staticRessults.IsUaRequired Then
                        sWert = staticRessults.OuterPerimeter.LsReq.
                            ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " & staticRessults.OuterPerimeter.LsAvailable.
                            ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                        sName = locAppMeasureUnit.MainLinearUnit.Symbol
                        PrintLine(g, $"{My.Resources.InputRessource.LengthOfRail} ({My.Resources.InputRessource.Required} / {My.Resources.InputRessource.Available})", "l", "s", sWert, sName)


                        sWert = staticRessults.OuterPerimeter.UReq.
                            ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)) & " / " & staticRessults.OuterPerimeter.UAvailable.
                            ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                        PrintLine(g, $"{My.Resources.InputRessource.LengthOfPerimeter} ({My.Resources.InputRessource.Required} / {My.Resources.InputRessource.Available})", "u", "out", sWert, sName)

                        sWert = staticRessults.OuterPerimeter.VRdc_aAddDeltaVEd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                        sName = locAppMeasureUnit.PointloadUnit.Symbol
                        PrintLine(g, My.Resources.InputRessource.PunchingResistanceWithoutPunchingShearReinforcement, "V", "Rd,c,out", sWert, sName)
                    Else
                        .OutTextRow(g, My.Resources.InputRessource.NoProofOutsideRequired)
                    End If

                    ' The dynamic outer perimeter check follows whether or not IsUaRequired was
                    ' set.
                    If staticRessults.IsDynamicsCalculated Then
                        PrintDynLoadUA(g, staticRessults)
                    End If

                    .OutTextRow(False) 'leere Zeile
                    ' V_Rd,sy comes after a blank row and is followed by its dynamic counterpart
                    ' when dynamics were calculated.
                    sWert = staticRessults.VRdSyAddDeltaVEd.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
                    sName = locAppMeasureUnit.PointloadUnit.Symbol
                    PrintLine(g, My.Resources.InputRessource.ResistanceWithPunchingShearReinforcement, "V", "Rd,sy", sWert, sName)

                    If staticRessults.IsDynamicsCalculated Then
                        PrintVRdSyDyn(g, staticRessults)
                    End If
                    .OutTextRow(False)

                    ' Reached only when reinforcement is required, ErrorID is 0 and β·VEd does not
                    ' exceed VRdMaxHDB.
                    PrintElements(g, staticRessults)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Print the values for the DynLoad Calculation
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="results"></param>
    ''' <remarks></remarks>
    Protected Sub PrintDynLoadUCrit(ByRef g As System.Drawing.Graphics, ByRef results As ETACalculationResult)
        Dim operatorSign As Char
        Dim dValue1 As Double, dValue2 As Double

        ' Prints the dynamic check at the control perimeter as one row of left side, sign and
        ' right side; the sign is decided on the values rounded to two decimals, the same
        ' precision the numbers are printed with, so 0.734 and 0.731 both become 0.73 and give
        ' "=".
        dValue1 = Math.Round(results.DynUCritValue1, 2)
        dValue2 = Math.Round(results.DynUCritValue2, 2)
        Dim myresult As Double
        myresult = dValue1 - dValue2

        ' The difference is rounded again because subtracting two rounded doubles can leave a
        ' remainder near 1E-17, which would turn equal printed values into "<" or ">".
        myresult = Math.Round(myresult, 2)


        If myresult < 0 Then
            operatorSign = "<"c
        ElseIf myresult > 0 Then
            operatorSign = ">"c
        Else
            operatorSign = "="c
        End If

        ' Both sides print the unrounded values with format 0.00; the numbers 0.5, 0.45 and 0.9 on
        ' the right are fixed text of the printed formula and feed no calculation here.
        Dim left As String = "</sym/b/>" & Dot & "V</bot/Ed,max/>/V</bot/Rd,c/> = " & results.DynUCritValue1.ToString("0.00")
        Dim right As String = results.DynUCritValue2.ToString("0.00") & " = </ITA/min/> { " & Format(0.5, "0.0") & " + " & Format(0.45, "0.00") _
           & Dot & "</sym/b/>" & Dot & "V</bot/Ed,min/> / V</bot/Rd,c/> ; " & Format(0.9, "0.0") & " }"


        PrintLine(g, left, operatorSign, right)

    End Sub

    ''' <summary>
    ''' Print the values for the DynLoad Calculation
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="results"></param>
    ''' <remarks></remarks>
    Protected Sub PrintDynLoadUA(ByRef g As System.Drawing.Graphics, ByRef results As ETACalculationResult)
        Dim operatorSign As Char
        Dim dValue1 As Double, dValue2 As Double

        ' Same rounding and sign rule as PrintDynLoadUCrit, applied to the outer perimeter values
        ' DynUaValue1 and DynUaValue2.
        dValue1 = Math.Round(results.DynUaValue1, 2)
        dValue2 = Math.Round(results.DynUaValue2, 2)
        Dim myresult As Double
        myresult = dValue1 - dValue2

        myresult = Math.Round(myresult, 2)

        If myresult < 0 Then
            operatorSign = "<"c
        ElseIf myresult > 0 Then
            operatorSign = ">"c
        Else
            operatorSign = "="c
        End If

        ' The formula text differs from the control-perimeter version only in the reduced dynamic
        ' β label and the Rd,c,out index.
        Dim left As String = "</sym/b/></bot/dyn, red/>" & Dot & "V</bot/Ed,max/> / V</bot/Rd,c,out/> = " & results.DynUaValue1.ToString("0.00")

        Dim right As String = results.DynUaValue2.ToString("0.00") & " = </ITA/min/> { " & Format(0.5, "0.0") & " + " & Format(0.45, "0.00") _
           & Dot & "</sym/b/></bot/dyn, red/>" & Dot & "V</bot/Ed,min/> / V</bot/Rd,c,out/> ; " & Format(0.9, "0.0") & " }"


        PrintLine(g, left, operatorSign, right)

    End Sub

    ''' <summary>
    ''' Prints the dynamic resistance of the reinforcement against the dynamic load range.
    ''' </summary>
    Protected Sub PrintVRdSyDyn(ByRef g As System.Drawing.Graphics, ByRef results As ETACalculationResult)
        Dim operatorSign As Char = " "c
        Dim myresult As Double, value1 As Double, value2 As Double

        value1 = results.VRdsydyn
        ' The load range is (VEdMax − VEdMin) in kN times the dynamic increase factor, rounded to
        ' one decimal: 300 kN, 100 kN and 20 % give 200 × 1.20 = 240.0 kN.
        value2 = Math.Round(((Pos.Loads.DynamicLoad.VEdMax(Pointload.kN) - Pos.Loads.DynamicLoad.VEdMin(Pointload.kN)) * (1 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100)), 1)
        ' Only the comparison uses VRdsydyn rounded to one decimal; value1 itself, not this
        ' rounded copy, goes into the printed text.
        myresult = Math.Round(value1, 1)

        If myresult < value2 Then
            operatorSign = "<"c
        ElseIf myresult > value2 Then
            operatorSign = ">"c
        Else
            operatorSign = "="c
        End If

        ' value2 is always computed in kN, so its unit is written literally after it.
        Me._PageFrame.OutTextRowf(g, "V</bot/Rd,sy dyn/> = " & V("m", "C") & Dot & V("n", "C") & Dot & "d</bot/A/>² / 4" & Dot & "</SYM/p/>" _
                                  & Dot & "</sym/Ds/></bot/Rsd/>/</sym/h/> = " & V(value1, locAppMeasureUnit.PointloadUnit, True, "") & " " & operatorSign &
                                  Format(value2, "0.0") & " kN = V</bot/Ed,dyn/></sym/#215/> </sym/b/></bot/dyn/>")
    End Sub

    ''' <summary>
    ''' Prints the minimum moment reinforcement explanation, split into rows, only when Rho is below
    ''' MinRhoMoments. The X and Y minima each appear in percent and as ratio times dm in cm, read
    ''' as cm²/m: 0.4 % at dm 25 cm gives 10 cm²/m.
    ''' </summary>
    Protected Sub PrintComment10529(g As System.Drawing.Graphics, results As IReinforcementRatioResult)

        With Me.PageFrame

            If results.Rho < results.MinRhoMoments Then
                .OutTextRow(False)
                ' Same "\n"-to-pipe splitting as in PrintRoh_LT_MinRoh_NA9_3_1_1.
                Dim legendText() = String.Format(My.Resources.InputRessource.MinimumMomentsEC2, results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm.Value(Linear.cm), results.MinRhoMomentsY, results.MinRhoMomentsY * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m").Replace("\n", "|").Split("|"c)
                For i As Integer = 0 To legendText.Length - 1
                    .OutTextRowf(g, legendText(i))
                Next
            End If

        End With

    End Sub

#Region "Print Column"
    ''' <summary>
    ''' Adds the column penetration depth after the inherited column rows, and only for the exact
    ''' design code "ETA"; variants such as ETANOR or ETAD do not print it.
    ''' </summary>
    Protected Overrides Sub PrintColumn(ByRef g As System.Drawing.Graphics)
        MyBase.PrintColumn(g)

        If Pos.Common.DesignCode = "ETA" Then
            Dim sWert As String = Pos.Geometry.Column.PenetrationDepth(locAppMeasureUnit.MainLinearUnit).
                                        ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
            Dim sName As String = locAppMeasureUnit.MainLinearUnit.Symbol
            PrintLine(g, My.Resources.InputRessource.ColumnPenetrationDepth, locVarNameService.Items("Column.PenetrationDepth").Name, locVarNameService.Items("Column.PenetrationDepth").Index, sWert, sName)

        End If
    End Sub
#End Region

#Region "Print Reinforcement"
    ''' <summary>
    ''' Prints the provided reinforcement in the form chosen by ReinforcementInputOptionIndex, then
    ''' the overall ratio. Each option casts RhoProvider to its own type, so the index and the
    ''' provider type have to agree or the CType throws InvalidCastException.
    ''' </summary>
    Protected Overrides Sub PrintReinforcement(ByRef g As System.Drawing.Graphics)
        ' The reinforcement cases read MaxRho from these results and leave out the maximum
        ' comparison when there are none.
        Dim staticRessults = GetStaticResults()

        Dim sWert As String, sName As String, txt As String

        ' Comparison sign on values rounded to two decimals: Rho 1.204 against MaxRho 1.2 becomes
        ' 1.20 against 1.20 and gives " = ".
        Dim symbolString As Func(Of Double, Double, String) =
            Function(value1, value2)
                If Math.Round(value1, 2) < Math.Round(value2, 2) Then
                    Return " < "

                ElseIf Math.Round(value1, 2) > Math.Round(value2, 2) Then
                    Return " > "
                Else
                    Return " = "
                End If

            End Function


        ' Index values other than 0 to 3 print no reinforcement rows at all.
        Select Case Pos.Geometry.Slab.ReinforcementInputOptionIndex

            ' **** ASX **** '
            Case 1    ' Reinforcementoption 1
                ' Areas per metre in X and Y, each followed by its directional ratio in percent
                ' from the provider.
                sWert = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asX(locAppMeasureUnit.AsSurfaceUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                sName = locAppMeasureUnit.AsSurfaceUnit.Symbol & "/m"
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00") & " %)"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asX").Name, locVarNameService.Items("reinfArea.asX").Index, sWert, sName & " " & txt)

                sWert = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asY(locAppMeasureUnit.AsSurfaceUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00") & " %)"
                PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asY").Name, locVarNameService.Items("reinfArea.asY").Index, sWert, sName & " " & txt)

                sWert = F(Pos.Geometry.Slab.RhoProvider.GetRoh(), "0.00")
                sName = "%"
                If staticRessults IsNot Nothing Then sName = sName & symbolString(Pos.Geometry.Slab.RhoProvider.GetRoh(), staticRessults.MaxRho) & F(staticRessults.MaxRho, "0.00") & " %"
                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, sWert, sName)

            Case 2  ' Reinforcementoption 2
                ' Bar count and diameter per direction; the variable-name columns stay empty and
                ' the directional ratio follows the value.
                sWert = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarCountX.ToString _
                    & " </SYM/#198/>" _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                sName = String.Empty
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00") & " %)"
                PrintLine(g, $"{My.Resources.InputRessource.CountXY} x {My.Resources.InputRessource.DiameterXY} {My.Resources.InputRessource.InTheXDirection}",
                          String.Empty, String.Empty, sWert, sName & " " & txt)


                sWert = CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarcountY.ToString _
                    & " </SYM/#198/>" _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00") & " %)"
                PrintLine(g, $"{My.Resources.InputRessource.CountXY} x {My.Resources.InputRessource.DiameterXY} {My.Resources.InputRessource.InTheYDirection}",
                          String.Empty, String.Empty, sWert, sName & " " & txt)

                sWert = F(Pos.Geometry.Slab.RhoProvider.GetRoh(), "0.00")
                sName = "%"
                If staticRessults IsNot Nothing Then sName = sName & symbolString(Pos.Geometry.Slab.RhoProvider.GetRoh(), staticRessults.MaxRho) & F(staticRessults.MaxRho, "0.00") & " %"
                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, sWert, sName)

            Case 3  ' Reinforcementoption 3
                ' Diameter and bar spacing per direction, both in the slab linear unit.
                sWert = "</SYM/#198/>" _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) _
                    & " / " _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceX(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                sName = locAppMeasureUnit.SlabLinearUnit.Symbol
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoX")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohX(), "0.00") & " %)"
                PrintLine(g, $"{My.Resources.InputRessource.DiameterXY} / {My.Resources.InputRessource.DistanceXY}", String.Empty, String.Empty, sWert, sName & " " & txt)

                sWert = "</SYM/#198/>" _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) _
                    & " / " _
                    & CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceY(locAppMeasureUnit.SlabLinearUnit).
                    ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
                txt = "(" & V(locVarNameService.Items("rhoSimple.RhoY")) & " = " & F(Pos.Geometry.Slab.RhoProvider.GetRohY(), "0.00") & " %)"
                PrintLine(g, $"{My.Resources.InputRessource.DiameterXY} / {My.Resources.InputRessource.DistanceXY}", String.Empty, String.Empty, sWert, sName & " " & txt)

                sWert = F(Pos.Geometry.Slab.RhoProvider.GetRoh(), "0.00")
                sName = "%"
                If staticRessults IsNot Nothing Then sName = sName & symbolString(Pos.Geometry.Slab.RhoProvider.GetRoh(), staticRessults.MaxRho) & F(staticRessults.MaxRho, "0.00") & " %"
                PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, sWert, sName)

            Case 0 ' ReinforcementOption 0
                ' Option 0 prints the entered ratio and derives the equal X and Y areas from it:
                ' GetRohX times dm in cm is taken as cm² per metre and converted to the display
                ' area unit, so 0.5 % at dm 20 cm gives 10 cm²/m.
                sWert = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple).Rho.ToString("0.0##")
                txt = $"({locVarNameService.Items("reinfArea.asX").Name}</bot/{locVarNameService.Items("reinfArea.asX").Index}/> = {locVarNameService.Items("reinfArea.asY").Name}</bot/{locVarNameService.Items("reinfArea.asY").Index}/> = {F(MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Convert(Pos.Geometry.Slab.RhoProvider.GetRohX() * Pos.Geometry.Slab.dm.Value(Linear.cm), Surface.cm2, locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))} {locAppMeasureUnit.AsSurfaceUnit.Symbol}/m)"
                sName = "%"

                ' Writes the row directly with the tab positions tabDescription, tabVarname and
                ' ar; argument {8} appends the MaxRho comparison formatted 0.0##, unlike the 0.00
                ' of the other options, and is empty when there are no static results.
                _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/>{8}</TAB/{1}/>=</TAB/{2}/>{6} {7}",
                                            tabDescription, tabVarname, ar, My.Resources.InputRessource.ReinforcementRatio,
                                            locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index,
                                            sWert, sName & " " & txt,
                                            If(staticRessults Is Nothing, String.Empty, " (" & symbolString(Pos.Geometry.Slab.RhoProvider.GetRoh(), staticRessults.MaxRho) & staticRessults.MaxRho.ToString("0.0##") & " %)")))

        End Select

        ' Shear slenderness comes from the results and is shown only for single foundations that
        ' have results.
        If Pos.Geometry.Slab.SlabType = Contracts.EnumDictionary.SlabTyp.SingleFoundation AndAlso staticRessults IsNot Nothing Then
            PrintLine(g, My.Resources.InputRessource.ShearSlenderness, "a</BOT+SYM/l/>/d", String.Empty, staticRessults.ShearSlenderness.ToString("0.0#"), "")
        End If

    End Sub
#End Region

    Protected Overrides Sub PrintMaterial(ByRef g As System.Drawing.Graphics)
        Dim sWert As String
        ' Only the exact design code "ETA" prints fyk = 500 N/mm² as fixed text; every other code
        ' looks up the steel label under "Slab.Steel." plus the enum name of
        ' Pos.Geometry.Slab.Steel.
        If Pos.Common.DesignCode.Equals("ETA") Then
            sWert = Pos.Geometry.Slab.Concrete & " / " & V("f", "yk") & "=500 N/mm² / B500"
        Else
            sWert = Pos.Geometry.Slab.Concrete & " / " & V(locVarNameService.Items("Slab.Steel." & Pos.Geometry.Slab.Steel.ToString())) & " / B500"
        End If

        Dim sName As String = String.Empty
        ' The label names FDB when the product is EProduct.FDB and HDB for any other product; IIf
        ' returns Object, hence the ToString.
        PrintLine(g, String.Concat(My.Resources.InputRessource.ConcreteSteel, " / ", IIf(Pos.Common.Product = EProduct.FDB, "FDB", "HDB").ToString), String.Empty, String.Empty, sWert, sName)

    End Sub


#End Region

End Class
