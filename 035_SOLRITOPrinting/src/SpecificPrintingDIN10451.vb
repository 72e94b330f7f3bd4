' Prints the DIN 1045-1 punching shear calculation onto a page frame from a
' DIN10451CalculationResult. PrintCalculation checks the reinforcement ratio limits first and
' stops early if they are not met. Otherwise it prints the load increase factor and the control
' perimeter values, then ends with one of three outcomes: no shear reinforcement, resistance
' exceeded, or a per-perimeter table from PrintValues. PrintComment10529 adds notes on the minimum
' moment reinforcement and the edge reinforcement. Every output goes through the shared _PageFrame
' row cursor, so the order of the calls sets the layout.
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia
Imports SellaVia.Math
Imports SellaVia.Measurement

<HdbSpecificPrinting(0, "All", "DIN 1045-1", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingDIN10451
  Inherits SpecificPrintingDefault

  Public Overrides Sub PrintCalculation(g As Graphics, Page As Integer)
    ' Results that are missing or of another calculation type print nothing on this page.
    If Me.Pos.Results Is Nothing OrElse (Not TypeOf Me.Pos.Results Is DIN10451CalculationResult) Then Exit Sub
    Dim Results As DIN10451CalculationResult = DirectCast(Me.Pos.Results, DIN10451CalculationResult)

    Dim DimChar As Char = " "

    With Me._PageFrame
      ' Rounding MaxRho to two decimals with a 0.0001 tolerance ignores tiny differences. For
      ' example, MaxRho 1.504 rounds to 1.50; Rho 1.50 passes, but Rho 1.51 gives 1.50 < 1.5099
      ' and the proof is reported as failed.
      If System.Math.Round(Results.MaxRho, 2) < Results.Rho - 0.0001 Then
        'Prüfung Einhaltung Bewehrungsgrad
        .OutTextRow(False)
        .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, Results.Rho, Results.MaxRho))
        .OutTextRow(False)
        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)
        Exit Sub
      End If

      ' The check works the other way for the minimum. MinRhoMoments 0.504 rounds to 0.50, which
      ' is not greater than Rho 0.5 + 0.0001, so the calculation goes on. PrintComment10529 still
      ' prints the minimum moments note later, because it compares the values without rounding.
      If System.Math.Round(Results.MinRhoMoments, 2) > Results.Rho + 0.0001 Then
        'Variante 2 kleinster Lastausmitte-> Druckimmitation nötig
        PrintComment10529(g, Results)
        .OutTextRow(False)

        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)
        Exit Sub
      End If

      .OutTextRow(False)

      If Results.IsLEFVisible Then
        .OutTextRowf(g, U(My.Resources.InputRessource.DeterminationOfLoadIncreaseFactor) & S("b"))
        .OutTextRow(False)

        ' When the load carries moments, the eccentricity is shown as the root of Mx² + My²
        ' divided by V_Ed. Otherwise only the final value of e is printed.
        If Me.Pos.Loads.StaticLoad.IsMoment Then
          .OutTextRowf(g, $"{V("StaticLoad.Mx")} = {Me.Pos.Loads.StaticLoad.Mx(locAppMeasureUnit.PointmomentUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointmomentUnit))} {locAppMeasureUnit.PointmomentUnit.Symbol}    {V("StaticLoad.My")} = {Me.Pos.Loads.StaticLoad.M_Y(locAppMeasureUnit.PointmomentUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointmomentUnit))} {locAppMeasureUnit.PointmomentUnit.Symbol}")
          .OutTextRowf(g, "e = </sqr/2/>" & V("StaticLoad.Mx") & "² + " & V("StaticLoad.My") & "²</sqr/E/>" & " / V</bot/Ed/> = " + $"{Me.Pos.Loads.StaticLoad.eOutOfCenter(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {locAppMeasureUnit.MainLinearUnit.Symbol}")
        Else
          .OutTextRowf(g, "e = " + $"{Me.Pos.Loads.StaticLoad.eOutOfCenter(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {locAppMeasureUnit.MainLinearUnit.Symbol}")
        End If

        .OutTextRow(False)

        Dim calc As String = "c</bot/x/> = " & V(Results.LoadIncreaseResults.Cx, locAppMeasureUnit.MainLinearUnit) & "    c</bot/y/> = " & V(Results.LoadIncreaseResults.Cy, locAppMeasureUnit.MainLinearUnit) & "  "

        Select Case Me.Pos.Common.UnitCase
          Case 5, 6, 7
            calc &= String.Format("c = {0}", V(Results.LoadIncreaseResults.C, locAppMeasureUnit.MainLinearUnit))
          Case Else
            calc &= String.Format("c = " & V(Results.LoadIncreaseResults.C, locAppMeasureUnit.MainLinearUnit))
        End Select

        .OutTextRowf(g, calc)

        .OutTextRow(False)

        ' The load increase factor is shown against its formula, which has a floor of 1.1, with
        ' three significant decimals at most.
        PrintLine(g, "</sym/b/>", "</k/max/> { 1+e/c</bot/ß/> ; " & 1.1.ToString("0.0") & " }", Results.BetaFactor.ToString("0.00#"), True)

        .OutTextRow(False)

      End If

      .OutTextRowf(g, U(My.Resources.InputRessource.AtTheControlPerimeter) & V(" u", "crit"))

      ' The perimeter label is annotated only when the governing perimeter type differs from the
      ' inner type.
      If Results.PerimeterType = Results.InnerPerimeterType Then
        PrintLine(g, V("u", "crit"), String.Empty, V(Results.UCrit, locAppMeasureUnit.MainLinearUnit), True)
      Else
        PrintLine(g, $"{V("u", "crit")} : {GetFormatCalculatedAsPerimeterTypeString(Results.InnerPerimeterType)}", String.Empty, V(Results.UCrit, locAppMeasureUnit.MainLinearUnit), True)
      End If

      PrintLine(g, "</sym/k/>", "1 + </sqr/2/>(200/d[mm]) </sqr/E/>", Results.Kappa.ToString("0.00"), True)
      PrintLine(g, "v</bot/Ed,crit/>", String.Empty, V(Results.VEdCritM, locAppMeasureUnit.LineloadUnit), True)

      ' Line resistance without shear reinforcement. The text is a printed formula; the value
      ' comes ready-made from Results.VRdCtCrit.
      PrintLine(g, "v</bot/Rd,ct,crit/>", "[" + Format(0.14, "0.00") + "</sym/k/>" + Dot + "(100" + Dot + "</sym/#114/></bot/1,crit/>" + Dot + "f</bot/ck/>)</top/1/3/>]" + Dot + "d", V(Results.VRdCtCrit, locAppMeasureUnit.LineloadUnit), True)
      PrintLine(g, "v</bot/Rd,ct/>", "v</bot/Rd,ct,crit/>" + Dot & "u</bot/crit/>", V(Results.VRdCt, locAppMeasureUnit.PointloadUnit), True)
      PrintLine(g, "v</bot/Rd,max/>", Format(1.5, "0.0") & Dot & "v</bot/Rd,ct,crit/>", V(Results.VRdMax, locAppMeasureUnit.LineloadUnit), True)
      PrintLine(g, "V</bot/Rd,max/>", "v</bot/Rd,max/>" & Dot & "u</bot/crit/>", V(Results.VRdMaxCrit, locAppMeasureUnit.PointloadUnit), True)

      ' Success path: shear reinforcement is not needed and no error is set. DimChar shows whether
      ' v_Ed,crit is strictly below or equal to the resistance.
      If Results.IsReinforcementRequired = False And Results.ErrorID = 0 Then

        .OutTextRow(False)
        If Results.VEdCritM < Results.VRdCtCrit Then DimChar = "<" Else DimChar = "="
        PrintLine(g, "v</bot/Ed,crit/> = " & V(Results.VEdCritM, locAppMeasureUnit.LineloadUnit), DimChar, V(Results.VRdCtCrit, locAppMeasureUnit.LineloadUnit) & " = v</bot/Rd,ct,crit/>")

        .LineRow(g)
        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
        .LineRow(g)

        'Anschlussverankerung  
        PrintComment10529(g, Results)
        Exit Sub

      End If

      ' Failure when the load exceeds v_Rd,max or the calculation reported any error code. In that
      ' case no perimeter table is printed.
      If Results.VEdCritM > Results.VRdMax Or Results.ErrorID <> 0 Then

        .OutTextRow(False)
        PrintLine(g, "v</bot/Ed,crit/> = " & V(Results.VEdCritM, locAppMeasureUnit.LineloadUnit), ">", V(Results.VRdMax, locAppMeasureUnit.LineloadUnit) & " = v</bot/Rd,max/>")
        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)

        Exit Sub
      End If

      ' Reaching this point means reinforcement is required within the maximum. The result object
      ' is passed as the perimeter list for the table.
      PrintValues(g, Results, Page)

      'Anschlussverankerung
      PrintComment10529(g, Results)
      'Lochrand
      PrintComment133212(g)

      ' The bond proof is printed only for prefabricated slabs, and it goes to the following
      ' page.
      If Pos.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab Then
        ' The bond proof uses the following page number, so it is drawn on the page after the
        ' calculation.
        PrintBoundProof(g, Page + 1, Results.BoundProofList)
      End If

    End With


  End Sub

  ''' <summary>
  ''' Print Betrachtung 10.3.1(9)
  ''' </summary>
  ''' <param name="g">Printing Graphic</param>
  ''' <param name="results">Calculation Results</param>
  Protected Sub PrintComment10529(ByRef g As Graphics, ByRef results As DIN10451CalculationResult)

    ' Each of the two notes prints on its own, so none, one or both can appear.
    With PageFrame

      If results.Rho < results.MinRhoMoments Then
        .OutTextRow(False)
        ' The resource text uses a literal "\n" as a line break marker. It is changed to "|" and
        ' split so that each part becomes its own row. The ratios are also multiplied by the slab
        ' dm in cm to give an area per metre.
        Dim Lines As String() = (String.Format(My.Resources.InputRessource.MinimumMoments, results.MinRhoMomentsX, results.MinRhoMomentsX * Pos.Geometry.Slab.dm.Value(Linear.cm), results.MinRhoMomentsY, results.MinRhoMomentsY * Pos.Geometry.Slab.dm.Value(Linear.cm), "cm²/m")).Replace("\n", "|").Split("|"c)
        For i As Integer = 0 To Lines.Length - 1
          .OutTextRowf(g, Lines(i))
        Next

      End If

      If results.IsDIN10529 Then
        .OutTextRow(False)
        ' Notes the spacing limit of 100 mm for the special edge reinforcement.
        .OutTextRowf(g, My.Resources.InputRessource.FollowingDIN10451SpecialEdgeReinforcement &
          V(" s", " w") & U(" < ") & V(100.0, Linear.mm))

        .OutTextRowf(g, My.Resources.InputRessource.NecassaryAlongFreeEdge)
      End If

    End With

  End Sub

  ''' <summary>
  ''' Builds the table of the perimeter results: one header row plus one row for each perimeter. The
  ''' row cursor moves the same way whether or not the table falls on the requested page.
  ''' </summary>
  Protected Sub PrintValues(ByRef g As Graphics, list As IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451), Page As Integer)

    With _PageFrame

      ' An empty list adds no rows and no footnote.
      If list.Count = 0 Then
        Exit Sub
      End If

      'Constants
      Dim x As Single = .ClientBound.Left
      Dim W As Single = .ClientBound.Right - x - 1.0F
      ' Row height factor. The table height is (Count + 1) × font size × 0.75, so 4 perimeters at
      ' 10 pt give 37.5.
      Dim ClientData As Single = 0.75F

      'Init Table
      Dim JTable As New Table
      JTable.Font = .Font
      JTable.LineWidth = 0.25F
      JTable.FixedCols = 0
      JTable.ColorFixed = Color.FromArgb(192, 192, 255)

      'Einstellung für optimierten Druck
      JTable.OptimizedForFax = Printingoptions.OptimizedForFax
      JTable.ColorBlackWhite = Printingoptions.ColorBlackWhite

      'Spalten anpassen
      Dim OuterPerimeter As Boolean = (CType(Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of DIN1045_1CalcOption), DIN1045_1CalcOption).OuterOptions <> 0)
      If Pos.Common.UnitCase = 1 Or
         Pos.Common.UnitCase = 5 Then
        OuterPerimeter = False
      End If

      Dim nCols As Integer = 7
      If OuterPerimeter Then
        nCols = 8
      End If

      ' The table starts at the current cursor height and spans the full client width.
      JTable.Init(x, .Current.Y, W, (list.Count + 1) * .Font.Size * ClientData, nCols, list.Count + 1)

      ' Drawing happens only when the current row lies on the page being rendered. Otherwise the
      ' same row advance is applied, so the later content keeps its position on each pass.
      If .PageOfRow(.Row) = Page Then
        'Draw
        JTable.Draw(g)

        ' Beschriftung
        JTable.fTextMatrix(g, 0, 0, "i", FontStyle.Regular)
        JTable.fTextMatrix(g, 0, 1, "lw</BOT/i/>", FontStyle.Regular)
        JTable.fTextMatrix(g, 0, 2, "u</BOT/i/>", FontStyle.Regular)
        JTable.fTextMatrix(g, 0, 3, "v</BOT/Ed,i/>", FontStyle.Regular)
        JTable.fTextMatrix(g, 0, 4, "A</BOT/sw,i/>", FontStyle.Regular)
        JTable.fTextMatrix(g, 0, 5, "v</BOT/Ed,i,a/>", FontStyle.Regular)
        If OuterPerimeter Then
          JTable.fTextMatrix(g, 0, 6, "ß</BOT/Ed,i,red/>", FontStyle.Regular)
        End If
        ' The last column index moves from 6 to 7 when the beta column is present.
        JTable.fTextMatrix(g, 0, 6 + nCols - 7, "v</BOT/Rd,ct,i,a/>", FontStyle.Regular)

        'Content
        Dim TestMinAsw As Boolean = False
        For i As Integer = 1 To list.Count
          JTable.fTextMatrix(g, i, 0, $"{i.ToString}", FontStyle.Regular)
          JTable.fTextMatrix(g, i, 1, $"{V(list(i - 1).LsReq, locAppMeasureUnit.MainLinearUnit)}", FontStyle.Regular)
          JTable.fTextMatrix(g, i, 2, $"{V(list(i - 1).U, locAppMeasureUnit.MainLinearUnit)}", FontStyle.Regular)
          JTable.fTextMatrix(g, i, 3, $"{V(list(i - 1).VEd, locAppMeasureUnit.LineloadUnit)}", FontStyle.Regular)
          ' An asterisk marks rows where minimum reinforcement governs. It ties to the footnote
          ' printed below the table.
          JTable.fTextMatrix(g, i, 4, $"{V(list(i - 1).Asw, locAppMeasureUnit.AsSurfaceUnit)} {IIf(list(i - 1).IsMinAsw, "*", String.Empty)}", FontStyle.Regular)
          JTable.fTextMatrix(g, i, 5, $"{V(list(i - 1).VEda, locAppMeasureUnit.LineloadUnit)}", FontStyle.Regular)
          If OuterPerimeter Then
            JTable.fTextMatrix(g, i, 6, $"{list(i - 1).BetaRed:0.00#}", FontStyle.Regular)
          End If
          JTable.fTextMatrix(g, i, 6 + nCols - 7, $"{V(list(i - 1).VRdCtA, locAppMeasureUnit.LineloadUnit)}", FontStyle.Regular)

          TestMinAsw = TestMinAsw OrElse list(i - 1).IsMinAsw
        Next

        If list.Count > 0 Then
          ' The cursor skips the rows the table covers, rounded up, plus one spacer row.
          .Row += RoundUp(JTable.Height / .HeightRow) + 1
        End If

        If TestMinAsw Then
          .OutTextRowf(g, My.Resources.InputRessource.MinimumReinforcementDecisive)
        End If

      Else
        If list.Count > 0 Then
          .Row += RoundUp(JTable.Height / .HeightRow) + 1
        End If

        ' The flag is computed again here so that a blank row takes the place of the footnote.
        ' This keeps the row count equal to the drawn branch.
        Dim TestMinAsw As Boolean = False
        For i As Integer = 1 To list.Count
          TestMinAsw = TestMinAsw OrElse list(i - 1).IsMinAsw
        Next

        If TestMinAsw Then
          .OutTextRow(False)
        End If

      End If

    End With

  End Sub

End Class
