' Lays out the printed report for punching-shear elements checked against ETA-based design codes,
' writing text rows and formula lines through the inherited page frame. PrintHeader writes the
' approval heading, the program version and a country suffix. It can also draw a boxed
' special-construction note and set a watermark. PrintCalculation drives the body: ratio checks
' can end it early, then come the load increase, one of two control-perimeter proofs, the
' outer-perimeter proof, the chosen arrangement and the minimum reinforcement. GetStaticResults
' and GetSeismicResults unwrap the position's result object for every printing method, and
' PrintGraphicInfoText prints installation hints whose row count has to agree with
' GraphicInfoTextRowCount.
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports SellaVia.Measurement
Imports HdbZ.Contracts

''' <summary>
''' The third argument lists design-code strings. PrintHeader's Select also accepts ETAD and ETAA
''' and throws NotImplementedException for any other code, so a code added here also needs a
''' matching Case there.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETA, ETAFR, ETAIT, ETANL, ETAPL, ETAES", True, EPrintingCategory.HDB_Z)>
Public Class SpecificPrintingETA_HDBZ
  Inherits SpecificPrintingETA

  ''' <summary>
  ''' Parameterless constructor with no body. Any setup happens in the base type's constructor,
  ''' which Visual Basic calls implicitly.
  ''' </summary>
  Public Sub New()
  End Sub

#Region "Serviceprovider"

#End Region

  ''' <summary>
  ''' The row count must match what PrintGraphicInfoText actually prints, because that method
  ''' compares it against its own note index before adding the bar-extension or bar-length note.
  ''' If a row is added or removed there without adjusting the count here, that note drops out
  ''' silently. Example: UnitCase 1 with no angled edge and no booklet option gives 4 + 16 = 20
  ''' rows. The same case for a single foundation gives 16.
  ''' </summary>
  Public Overrides ReadOnly Property GraphicInfoTextRowCount As Integer
    Get
      ' These are the base rows per UnitCase, before the optional and fixed rows are added.
      ' Example: UnitCase 8 with an angled edge and the booklet option gives 5 + 1 + 1 + 16 = 23.
      ' UnitCase 2 with neither gives 6 + 16 = 22.
      Dim rowCount As Integer
      Select Case Pos.Common.UnitCase
        Case 1, 5, 10
          rowCount = 4
        Case 8, 9
          rowCount = 5
        Case Else
          rowCount = 6
      End Select
      ' The angled-edge row pairs with the longer note that PrintGraphicInfoText builds when
      ' CheckMarginAngle is true.
      If CheckMarginAngle() Then
        rowCount += 1
      End If
      ' The same option makes PrintGraphicInfoText print the extra booklet line and raise its note
      ' index from 5 to 6.
      If OptionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value Then
        rowCount += 1
      End If
      ' Sixteen fixed rows are added in every case, and the four-row reduction below comes after
      ' them.
      rowCount += 16
      ' This condition mirrors the one in PrintGraphicInfoText that skips the minimum bar-length
      ' block. Because Or evaluates both operands, Pos.Loads.StaticLoad is read even for single
      ' foundations. Example: UnitCase 5 as a single foundation with the booklet option gives 4 +
      ' 1 + 16 − 4 = 17.
      If Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Or Pos.Loads.StaticLoad.IsLoadDin4149 Then
        rowCount -= 4
      End If
      Return rowCount
    End Get
  End Property

  ''' <summary>
  ''' Prints the header block. Within this class DesignCode is assigned only here, and
  ''' GetCalculationBasisAddon reads it. So this header has to be printed before PrintVrdc for the
  ''' country standard to match the current code.
  ''' </summary>
  Public Overrides Sub PrintHeader(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)

    Me.DesignCode = CType(Me.DesignCodeService.Code, DesignCode)
    ' The version text is the entry assembly's description attribute. Indexing (0) throws
    ' IndexOutOfRangeException when that attribute is absent, because GetCustomAttributes then
    ' returns an empty array.
    Dim version As String = CType(System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)(0), System.Reflection.AssemblyDescriptionAttribute).Description

    With Me._PageFrame
      .OutTextMultiRowf(g, My.Resources.HeaderRessource.DalnonoHDBZPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA220360AndMeldatorDeclarationOfPerformanceH09220360)

      ' The program version fills placeholder {0} of the resource text. The trailing space
      ' separates it from the country suffix appended below.
      Dim headerText11 As String = String.Format(My.Resources.HeaderRessource.DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2AndTheSupplementaryRegulationsOfEOTATR079, version) + " "

      ' This reads the project's code string Pos.Common.DesignCode, not the DesignCode object
      ' assigned above. "ETA" appends nothing. Any string not listed throws, which aborts the
      ' header print before anything after this point is written.
      Select Case Me.Pos.Common.DesignCode
        Case "ETA"
        Case "ETAD" : headerText11 += My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_D
        Case "ETAA" : headerText11 += My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_A
        Case "ETAPL" : headerText11 += My.Resources.HeaderRessource.GermanyGeneralConstructionTechniquePermit_PL
        Case "ETAFR" : headerText11 += "(France)"
        Case "ETAIT" : headerText11 += "(Italy)"
        Case "ETANL" : headerText11 += "(NL)"
        Case "ETAES" : headerText11 += "(Spain)"
        Case Else : Throw New NotImplementedException(String.Format("The DesignCode {0} is not supported.", Me.Pos.Common.DesignCode))
      End Select

      ' Printed once the suffix is complete, followed by an empty row.
      .OutTextMultiRowf(g, headerText11)
      .OutTextRow(False)

      ' A 6-point font in the frame's current font family is used for the small print. The
      ' previous font is restored inside the Using block, before font1 is disposed, so the page
      ' frame is never left holding a disposed font.
      Using font1 As New Font(.Font.Name, 6.0F)
        Dim beforeFont = .Font
        .Font = font1
        .OutTextMultiRowf(g, My.Resources.HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply)

        ' The special-construction box is drawn while the small font is active, right below the
        ' disclaimer. All three conditions must hold: results exist, GetStaticResults returns an
        ' IETAResults (Nothing fails the TypeOf test), and IsSpecialConstruction is true.
        If Not Pos.Results Is Nothing AndAlso TypeOf Me.GetStaticResults() Is IETAResults AndAlso Me.GetStaticResults().IsSpecialConstruction Then DrawSpecialConstructionBox(g, Page)

        .Font = beforeFont
      End Using
      .OutTextRow(False)

    End With
  End Sub
#Region "special construction"

  ''' <summary>
  ''' Draws a gray-framed one-line box at the current row and reserves its height in the layout.
  ''' Page is not read here; the frame's own page state decides whether anything is drawn.
  ''' </summary>
  Private Sub DrawSpecialConstructionBox(ByVal g As Graphics, ByVal Page As Integer)

    Dim wtbHeight = 7
    ' The box is 7 units high, starts 4 units above the current Y and is inset by 1 unit on each
    ' side of the client area. The text rectangle below is inset a further 2 units per side, which
    ' leaves 7 − 4 = 3 units of text height.
    Dim sbound = New Rectangle(_PageFrame.ClientBound.Left + 1, _PageFrame.Current.Y - 4, _PageFrame.ClientBound.Width - 2, wtbHeight)
    ' The Y captured before drawing is the base for the row advance at the end, so drawing cannot
    ' shift it.
    Dim y1 As Double = _PageFrame.Current.Y

    ' Drawing and the watermark happen only when the frame's current page equals the page of the
    ' current row. The row advance at the end runs either way, so the following content lands at
    ' the same position in both cases.
    If _PageFrame.Page = _PageFrame.PageOfRow(_PageFrame.Row) Then
      Using pen1 As New Pen(Brushes.Gray, 0.5F)
        g.DrawRectangle(pen1, sbound)
        Dim rect2 = New Rectangle(sbound.X + 2, sbound.Y + 2, sbound.Width - 4, sbound.Height - 4)
        Dim specialConstructionText = String.Format("{0} ({1})", My.Resources.HeaderRessource.SpecialConstruction, "engineering@manufacturer.example")
        g.DrawString(specialConstructionText, New Font(_PageFrame.Font.Name, 6.0F), Brushes.Black, rect2)
      End Using

      ' The watermark is set only when none is visible, so an existing watermark text is not
      ' replaced.
      If Not _PageFrame.WaterMarkVisible Then
        _PageFrame.WaterMarkVisible = True
        _PageFrame.WaterMarkText = My.Resources.Resources.CheckDeliverability
      End If
    End If
    ' Moves the frame to the box bottom plus one row height. Example: y1 = 200, box height 7 and
    ' HeightRow 4 put the row at Y 211.
    _PageFrame.SetRowAtCurrentY(y1 + sbound.Height + _PageFrame.HeightRow)
  End Sub

#End Region

  ''' <summary>
  ''' Builds the country-specific standard reference from DesignCode.ContryCode, which PrintHeader
  ''' sets. addon2 is written through ByRef. For a country code not listed it keeps whatever the
  ''' caller passed in, and addon1 stays empty. The return value joins both with a space, so an
  ''' unmatched code with an empty addon2 returns a single space.
  ''' </summary>
  Private Function GetCalculationBasisAddon(ByRef addon2 As String) As String
    Dim addon1 As String = ""

    ' Only some branches also set addon1, an introductory resource text. The others supply just
    ' the standard text in addon2.
    If Me.DesignCode.ContryCode = 49 Then
      addon1 = My.Resources.HeaderRessource.ApplicableWith
      addon2 = "DIN EN 1992-1-1/NA:2013-04 + A1:2015-12"
    ElseIf Me.DesignCode.ContryCode = 47 Then
      addon2 = "NS-EN 1992-1-1/NA:2008"
    ElseIf Me.DesignCode.ContryCode = 46 Then
      addon2 = "BFS 2010:3 EKS 6"
    ElseIf Me.DesignCode.ContryCode = 43 Then
      addon2 = "ÖNORM B 1992-1-1:2011-12-01"
    ElseIf Me.DesignCode.ContryCode = 0 Then
      addon1 = My.Resources.HeaderRessource.CalculationBasisAddonEurope
      addon2 = ", EN 1992-1-1:2004 + AC:2010 + A1:2014"
    ElseIf Me.DesignCode.ContryCode = 48 Then
      addon2 = "PN-EN 1992-1-1 and PN-EN 1992-1-1:2008/NA:2018-11"
    ElseIf Me.DesignCode.ContryCode = 33 Then
      addon2 = "France"
    ElseIf Me.DesignCode.ContryCode = 39 Then
      addon2 = "Italy"
    ElseIf Me.DesignCode.ContryCode = 31 Then
      addon2 = "NL"
    ElseIf Me.DesignCode.ContryCode = 34 Then
      addon2 = "Spain"
    End If

    Return addon1 + " " + addon2
  End Function

  ''' <summary>
  ''' Unwraps the static results. A direct IETAResults is returned as it is, and an IETADResults
  ''' yields its StaticResults. Anything else, including a missing position or missing results,
  ''' gives Nothing. IETAResults is tested first, so an object implementing both interfaces is
  ''' returned directly. Every caller in this class checks for Nothing before use.
  ''' </summary>
  Protected Function GetStaticResults() As IETAResults
    If Not Pos Is Nothing AndAlso Not Pos.Results Is Nothing Then
      If TypeOf Pos.Results Is IETAResults Then
        Return DirectCast(Pos.Results, IETAResults)
      End If

      If TypeOf Pos.Results Is IETADResults Then
        Return DirectCast(Pos.Results, IETADResults).StaticResults
      End If
    End If
    Return Nothing
  End Function
  ''' <summary>
  ''' Seismic results exist only on IETADResults. For a plain IETAResults this returns Nothing, and
  ''' PrintComment_DIN4149 then prints nothing.
  ''' </summary>
  Protected Function GetSeismicResults() As IETAResults
    If Not Pos Is Nothing AndAlso Not Pos.Results Is Nothing AndAlso TypeOf Pos.Results Is IETADResults Then
      Return DirectCast(Pos.Results, IETADResults).SeismicResults
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Prints the derivation of the load increase factor only when the EC2 inner-perimeter option is
  ''' selected; otherwise only the closing blank row is written. PrintCalculation calls this before
  ''' either perimeter method, so the formula's u symbol shows whatever UIndex the most recent
  ''' perimeter print left in that field.
  ''' </summary>
  Protected Sub printPlasticLoadIncrease(ByRef g As Graphics, results As IETAResults)

    With Me.PageFrame
      ' LoadIncreaseResults is later cast to IEC2LoadIncreaseResults, which throws
      ' InvalidCastException if the results hold another implementation. Only this EC2 branch
      ' performs that cast.
      If Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of EC2CalcOption).InnerOptions = EC2CalcOption.InnerPerimeterOptions.EC2 Then
        ' This string is display text only. The number printed beside it is results.BetaFactor;
        ' nothing evaluates this formula.
        Dim beta = String.Format("1 + {0} </sqr/2/>({1}" + Dot + "{2}/({3}" + Dot + "{4}))²+({5}" + Dot + "{6}/({7}" + Dot + "{8}))²</sqr/E/>",
                                 Me.V("u", Me.UIndex), Me.V("StaticLoad.kx"), Me.V("M", "Ed, x"), Me.V("StaticLoad.VEd"), Me.V("StaticLoad.W1x"), Me.V("StaticLoad.ky"), Me.V("M", "Ed,y"), Me.V("StaticLoad.VEd"), Me.V("StaticLoad.W1y"))
        ' Tab position for the second column of each paired row, so x and y values line up under
        ' each other.
        Dim NTab As Double = 50
        .OutTextRowf(g, Me.U(My.Resources.InputRessource.DeterminationOfLoadIncreaseFactor) + " " + Me.S("b") + " " + My.Resources.InputRessource.EC2)
        .OutTextRow(False)
        ' Eccentricities are printed only when the load was not entered as moments. The moments
        ' and the kx/ky and W1x/W1y rows are printed in both cases.
        If Not Pos.Loads.StaticLoad.IsMoment Then
          .OutTextRowf(g, String.Format("{0} = {1}" + Me.T("{2} = {3}", NTab),
                       V("StaticLoad.eOutOfCenter"), V("StaticLoad.Mx") + "/" + V("StaticLoad.VEd") + " = " + V(Pos.Loads.StaticLoad.eOutOfCenter(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True),
                       V("StaticLoad.eOutOfCenterY"), V("StaticLoad.My") + "/" + V("StaticLoad.VEd") + " = " + V(Pos.Loads.StaticLoad.eOutOfCenterY(locAppMeasureUnit.MainLinearUnit), locAppMeasureUnit.MainLinearUnit, True)))
        End If
        .OutTextRowf(g, String.Format("{0} = {1}" + Me.T("{2} = {3}", NTab),
                     V("StaticLoad.Mx"), V(Pos.Loads.StaticLoad.Mx(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True),
                     V("StaticLoad.My"), V(Pos.Loads.StaticLoad.M_Y(locAppMeasureUnit.PointmomentUnit), locAppMeasureUnit.PointmomentUnit, True)))
        .OutTextRowf(g, String.Format("{0} = {1}" + Me.T("{2} = {3}", NTab),
                           V("StaticLoad.kx"), CType(results.LoadIncreaseResults, IEC2LoadIncreaseResults).kx.ToString("0.00##"),
                           V("StaticLoad.ky"), CType(results.LoadIncreaseResults, IEC2LoadIncreaseResults).ky.ToString("0.00##")))

        .OutTextRowf(g, String.Format("{0} = {1}" + Me.T("{2} = {3}", NTab),
                           V("StaticLoad.W1x"), V(CType(results.LoadIncreaseResults, IEC2LoadIncreaseResults).W1x, locAppMeasureUnit.AsSurfaceUnit, True),
                           V("StaticLoad.W1y"), V(CType(results.LoadIncreaseResults, IEC2LoadIncreaseResults).W1y, locAppMeasureUnit.AsSurfaceUnit, True)))
        .OutTextRow(False)
        ' BetaFactor is printed with format 0.0##. For example, 1.15 stays 1.15 and 1.1234 becomes
        ' 1.123.
        PrintLine(g, "ß", beta, results.BetaFactor.ToString("0.0##"), True)
      End If
      .OutTextRow(False)
    End With
  End Sub

  ''' <summary>
  ''' Main body of the report; nothing is printed unless static results exist. The order matters.
  ''' Ratio checks can end the body before any proof. Each inner-perimeter method returns False
  ''' after printing a final verdict, which ends the body before the outer perimeter, arrangement
  ''' data and minimum reinforcement.
  ''' </summary>
  Public Overrides Sub PrintCalculation(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)
    Dim formularlsw As String

    If Not Pos.Results Is Nothing AndAlso TypeOf Me.GetStaticResults() Is IETAResults Then
      Dim sResults = GetStaticResults()

      ' MaxRho is rounded to two decimals and compared with a 0.0001 tolerance. Example: MaxRho
      ' 1.504 rounds to 1.50. Rho 1.50 gives 1.50 < 1.4999, false, so printing continues. Rho 1.51
      ' gives 1.50 < 1.5099, true, so the exceeded message and the failure verdict end the print.
      If Math.Round(sResults.MaxRho, 2) < sResults.Rho - 0.0001 Then
        With PageFrame
          .OutTextRow(False)
          .OutTextRowf(g, String.Format(My.Resources.InputRessource.ExistingReinforcementRatioIsLargerThanTheMaxPermitted, sResults.Rho, sResults.MaxRho))
          .OutTextRow(False)
          .LineRow(g)
          .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
          .LineRow(g)
        End With
        Exit Sub
      ElseIf Me.PrintRoh_LT_MinRoh(g, sResults) Then
        Exit Sub
      End If

      Dim deltaErg As Char = " "
      Dim formularDeltaErg = String.Empty
      Dim deltaFormular = String.Empty

      ' The concrete capacity line with the country standard is printed only when reinforcement is
      ' required and no error is set.
      If sResults.IsReinforcementRequired And sResults.ErrorID = 0 Then
        PrintVrdc(g, sResults)
      End If

      ' Runs before either inner-perimeter method, so UIndex still holds the value set by an
      ' earlier print when the beta formula text is built.
      printPlasticLoadIncrease(g, sResults)

      ' With no required reinforcement and no error, the element-specific variant is used;
      ' otherwise the general one. Each returns False after printing its verdict, which ends this
      ' method before the outer perimeter.
      If Not sResults.IsReinforcementRequired And sResults.ErrorID = 0 Then
        If Not Me.printInnerPerimeterHDBCalculation(g, sResults) Then Exit Sub
        printOuterPerimeterCalculation(g, sResults)
      Else
        If Not printInnerPerimeterCalculation(g, sResults) Then Exit Sub
        printOuterPerimeterCalculation(g, sResults)
      End If


      ' The decisive-load-case block appears for DIN 4149 loads, or when the dynamic VEdMax
      ' exceeds 0.1 kN. Because Or is used, both sides are always evaluated.
      If Pos.Loads.StaticLoad.IsLoadDin4149 Or Pos.Loads.DynamicLoad.VEdMax(Pointload.kN) > 0.1 Then
        With Me.PageFrame
          ' The page-break thresholds keep the following block together. Seven rows are needed
          ' when the decisive-case line is added, six otherwise.
          If .RowDistanceToPageEnd < 7 Then
            .NewPage()
          End If
          ' Each enum value prints its label with the matching VEd subscript. Values not listed
          ' print nothing.
          Select Case sResults.DecisiveReinforcement
            Case EDecisiveCalculation.Static
              .OutTextRowf(g, My.Resources.InputRessource.DecisiveLoadcaseStaticLoads + " V</BOT/Ed/>")
            Case EDecisiveCalculation.NonPredominantlyStatic
              .OutTextRowf(g, My.Resources.InputRessource.DecisiveLoadcaseNonPredominantlyStaticLoads + " V</BOT/Ed,dyn/>")
            Case EDecisiveCalculation.Seismic
              .OutTextRowf(g, My.Resources.InputRessource.DecisiveLoadcaseLoadsDueToEarthquake + " V</BOT/Ed,E/>")
            Case EDecisiveCalculation.Minimum
              .OutTextRow(g, My.Resources.InputRessource.MinimumAmountOfShearReinforcementForEarthquakeAccording)
            Case Else
          End Select
        End With
      Else
        If Me.PageFrame.RowDistanceToPageEnd < 6 Then
          Me.PageFrame.NewPage()
        End If
      End If
      Me.PageFrame.LineRow(g)
      Dim width1 As Double = -103 + Me.PageFrame.ClientBound.Width
      ' Prints the name of the first arranged element. Elements must hold at least one entry, or
      ' indexing throws.
      Me.PageFrame.OutTextRowf(g, String.Format("{0} : </tab/{1}/>{2}", My.Resources.InputRessource.TypeChosen + ":", Me.TabStop - 10, sResults.Arrangement.Elements(0).Element.Name))
      Me.PageFrame.LineRow(g)
      Me.PageFrame.OutTextRowf(g, My.Resources.InputRessource.NumberOfHDBZPerColumn + " " + sResults.Arrangement.Elements.Count.ToString, False)
      Me.PageFrame.OutTextRowf(g, String.Format("</tab/{0}/>{1} = {2}", Me.TabStop, My.Resources.InputRessource.NumberOfColumns, Pos.Common.Count))
      ' The ring count is the largest RingNumber among the elements. Max throws
      ' InvalidOperationException on an empty sequence.
      Me.PageFrame.OutTextRowf(g, My.Resources.InputRessource.NumberOfRings + " n = " + CType(sResults.Arrangement.Elements.Max(Function(d) d.RingNumber), String), False)
      Me.PageFrame.OutTextRow(False)
      'Print VRdcs
      Me.PrintVRdcs(g, sResults)
      Me.PageFrame.OutTextRow(False)

      Me.PageFrame.OutTextRow(g, My.Resources.InputRessource.MinReinforcementAccordingToZ151330)
      ' The label shows half of d_crit, formatted 0.0, with the main linear unit's symbol. For
      ' example, d_crit 240 prints 120.0 followed by that symbol.
      PrintLine(g, String.Format("u ({0:0.0} {1})", sResults.d_crit * 0.5, CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol), String.Empty, V(sResults.u05d, locAppMeasureUnit.MainLinearUnit, True) + "(0,5*d)", True)

      ' Compares the required minimum area with the provided one. The sign from GetCompareChar is
      ' printed between the two formulas.
      deltaErg = Me.GetCompareChar(sResults.AswMin10d_req, sResults.AswMin10d_prov)
      formularlsw = V("A", "sw,min,1,0d,prov") + " = " + V(sResults.AswMin10d_prov, locAppMeasureUnit.AsSurfaceUnit, True)
      PrintLine(g, V("A", "sw,min,1,0d,req") + " = " + V(sResults.AswMin10d_req, locAppMeasureUnit.AsSurfaceUnit, True), deltaErg, formularlsw)

      ' Uses GetSeismicResults. When that returns Nothing the comment method prints nothing.
      If Pos.Loads.StaticLoad.IsLoadDin4149 Then
        PrintComment_DIN4149(g, GetSeismicResults())
      End If

      ' Only the exact code string ETAD triggers this block.
      If Pos.Common.DesignCode = "ETAD" Then
        PrintFailureReinforcement(g)
      End If

      ' Quality marks are printed last and receive the reinforcement-required flag.
      Me.PrintQualityMarks(g, Page, sResults.IsReinforcementRequired)

    End If
  End Sub

  ''' <summary>
  ''' Prints the concrete capacity line, headed by the country standard, only when an inner
  ''' perimeter exists. VEd is scaled by BetaFactor, the same scaling the inner-perimeter proofs
  ''' use, and compared with VRdcAddDeltaVEd.
  ''' </summary>
  Private Sub PrintVrdc(ByRef g As Graphics, results As IETAResults)
    If Not results.InnerPerimeter Is Nothing Then
      Dim deltaErg = " "c
      Dim deltaFormular = String.Empty
      Dim VEd = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaFactor

      deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, VEd)
      deltaFormular = String.Format(Me.V("V", "Ed") + Me.Dot + Me.S("b") + " = " + Me.V(VEd, locAppMeasureUnit.PointloadUnit, True))
      Dim addon = ""

      ' addon is filled through the ByRef parameter with the country standard. It stays empty for
      ' a country code not handled there.
      GetCalculationBasisAddon(addon)

      PageFrame.OutTextRowf(g, Me.U(String.Format(My.Resources.InputRessource.ConcreteLoadBearingStrengthAccordingTo0exceeded, addon)))
      PrintLine(g, V("V", "Rd,c(EC2)") + "+ </SYM/D/>V</BOT/Ed/> = " + V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)

      PageFrame.OutTextRow(False)
    End If
  End Sub
  ''' <summary>
  ''' General control-perimeter proof. Returns False after printing a final verdict: no
  ''' reinforcement required, resistance exceeded, or an error. Returns True when the
  ''' outer-perimeter proof should follow. It is Overridable, so a derived printer can replace it
  ''' while PrintCalculation keeps the same flow.
  ''' </summary>
  Protected Overridable Function printInnerPerimeterCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
    Dim deltaErg = " "c
    Dim deltaFormular = String.Empty
    Dim formularlsw = String.Empty

    With Me.PageFrame

      ' UIndex is instance state. Every u symbol printed afterwards reads it, and so does
      ' printPlasticLoadIncrease on the next report.
      Me.UIndex = "1"
      Dim VEd As Double = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaFactor

      ' Ground slabs and single foundations print a plain u. Other types print u1.
      If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then Me.UIndex = String.Empty

      .OutTextRowf(g, Me.U(String.Format(My.Resources.InputRessource.ProofAtTheControlPerimeter, " u")))
      ' An extra line names the perimeter type only when the inner perimeter was computed with a
      ' different type than the overall result.
      If results.PerimeterType <> results.InnerPerimeter.PerimeterType Then
        .OutTextRowf(g, GetFormatCalculatedAsPerimeterTypeString(results.InnerPerimeter.PerimeterType))
      End If

      Select Case Pos.Geometry.Slab.SlabType
        Case SlabTyp.CastInSituSlab, SlabTyp.PrefabricatedSlab
          ' For cast-in-situ and prefabricated slabs the ratio u0/d_crit is printed; other slab
          ' types skip it. Example: u0 = 160 and d_crit = 20 in the same unit give 8.
          Dim formula = F(results.InnerPerimeter.u0 / results.d_crit, locAppMeasureUnit.MainLinearUnit)
          Dim u0ad = New ASFrame.Formula.Operation() With {
            .Operand1 = New ASFrame.Formula.VarnameOperand() With {.Name = "u", .Index = "0"},
            .Operator = "/",
           .Operand2 = New ASFrame.Formula.VarnameOperand() With {.Name = locVarNameService.Items("Slab.dm").Name, .Index = locVarNameService.Items("Slab.dm").Index}
          }
          PrintLine(g, My.Resources.InputRessource.AppliedColumnPerimeter, u0ad, formula, True)
      End Select

      ' Penetration depths up to 0.1 mm count as none, so the effective-height line appears only
      ' when there is a real penetration.
      If Pos.Geometry.Column.PenetrationDepth(Linear.mm) > 0.1 Then _
          PrintLine(g, My.Resources.InputRessource.EffectiveStaticHeight, String.Format("{0} − {1}</BOT/{2}/>", locVarNameService.Items("Slab.dm").Name, locVarNameService.Items("Column.PenetrationDepth").Name, locVarNameService.Items("Column.PenetrationDepth").Index), "", results.d_crit.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol)

      ' A critical distance above 0.1 selects the a_crit presentation: the distance, the area
      ' inside it and the perimeter at that distance. Otherwise only u1 is printed.
      If results.InnerPerimeter.ls_ACrit > 0.1 Then
        Dim formular3 = String.Empty
        ' Only bottom plates get a suffix. It is the iterative label when soil pressure is
        ' iterated; otherwise it is the value 1 formatted as 0.0 and followed by d.
        If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then
          If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
            formular3 = String.Format(" ({0})", My.Resources.InputRessource.Iterative)
          Else
            formular3 = String.Format(" ({0:0.0} d)", 1)
          End If
        End If

        PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.DistanceToTheControlPerimeter, "a</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True) + formular3, True)

        ' When the area belongs to a different perimeter type than the overall result, the
        ' internal-column label is appended.
        If results.PerimeterType <> results.InnerPerimeter.PerimeterType_Acrit Then
          PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheCriticalPerimeter, "A</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##") + String.Format(" ({0})", My.Resources.InputRessource.InternalColumn), True)
        Else
          PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheCriticalPerimeter, "A</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
        End If

        PrintLine(g, String.Format("{0} ({1})", V("u", Me.UIndex), V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)),
                                    String.Empty, V(results.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
      Else
        PrintLine(g, V("u", Me.UIndex),
                  String.Empty, V(results.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
      End If

      PrintLine(g, "k", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", results.kappa.ToString("0.00"), True)

      ' The ETAD code uses a different label resource for the same CRdc value.
      If Pos.Common.DesignCode = "ETAD" Then
        PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorOfZ151330, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
      Else
        PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
      End If

      ' The three branches differ in formula text and in what is compared. Bottom plates and
      ' single foundations compare VRdc_HDBZ_AddDeltaVEd with the local VEd. All other slab types
      ' compare InnerPerimeter.VRdc.
      Select Case Pos.Geometry.Slab.SlabType
        Case SlabTyp.BottomPlate
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>)</top/1/3/>" + Dot + "k</bot/c/>" + Dot + "f</bot/ck/></top/1/2/>" + Dot + "2" + Dot + "d/a</bot/crit/>", V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2") + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          deltaErg = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)
          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))

          ' With iterative soil pressure the soil term is shown without the 0.5 factor that the
          ' non-iterative text includes.
          If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
            PrintLine(g, V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
          Else
            PrintLine(g, V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + 0.5.ToString("0.0") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
          End If

        Case SlabTyp.SingleFoundation
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>" + Dot + "2d/a</bot/crit/>", V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2") + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          deltaErg = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)

          ' With automatic sigma0 the text divides by (1 − A_crit/A) instead of adding a
          ' soil-pressure term.
          If Pos.Loads.StaticLoad.IsSigma0Auto Then
            formularlsw = V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d / (1 − A</BOT/crit/>/A) = " + Me.V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
          Else
            formularlsw = V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.VRdc_HDBZ_AddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
          End If

          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
          PrintLine(g, formularlsw, deltaErg, deltaFormular)

        Case Else
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>", V(results.vRdc_HDBZ_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2"), V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          deltaErg = GetCompareChar(results.VRdc_HDBZ_AddDeltaVEd, VEd)
          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
          PrintLine(g, V("V", "Rd,c") + " = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d = " + V(results.InnerPerimeter.VRdc, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
      End Select

      If results.IsReinforcementRequired Then
        ' The BottomPlate and SingleFoundation cases below replace this sign with a comparison against the local
        ' VEd. Only Case Else keeps the comparison against results.VEd_x_BetaFactor.
        deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, results.VEd_x_BetaFactor)
        ' Captured once before the slab-type branches. The ETAD text in Case Else prints it twice.
        Dim preFactor = results.VRdMaxPreFactor
        Select Case Pos.Geometry.Slab.SlabType
          Case SlabTyp.BottomPlate
            If Me.Pos.Common.DesignCode = "ETAD" Then
              ' For ETAD bottom plates, VRdMaxPreFactor is printed on its own line before the
              ' comparison.
              PrintLine(g, String.Format("</SYM/a/></BOT/max/>", 0.12.ToString("0.00")), String.Empty, results.VRdMaxPreFactor.ToString("0.00#"), True)
            End If


            ' Bottom plates and single foundations compare VRdmax with the local VEd, which is
            ' already scaled by BetaFactor.
            deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, VEd)
            If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + 0.5.ToString("0.0") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If

          Case SlabTyp.SingleFoundation
            ' For ETAD single foundations, the prefactor line appears only when ShearSlenderness
            ' exceeds 2. It prints the fixed 0.12 text, not VRdMaxPreFactor.
            If Me.Pos.Common.DesignCode = "ETAD" And (results.ShearSlenderness > 2) Then

              PrintLine(g, String.Format(String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max/>", "C</bot/Rd,c/>")), String.Empty, 0.12.ToString("0.00"), True)
            End If


            deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, VEd)
            If Pos.Loads.StaticLoad.IsSigma0Auto Then
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + "(" + Me.V("V", "Rd,c") + "/ (1 − A</BOT/crit/>/A)) = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If


          Case Else

            ' When the two ETAD prefactors differ by more than 0.0001, VRdc is rescaled for
            ' display. Example: VRdc 500, CRdc 0.18 and CRdc_VRdMax 0.12 give 500 / 0.18 × 0.12 =
            ' 333.33, shown before the final VRdmax.
            If Me.Pos.Common.DesignCode = "ETAD" AndAlso Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
              deltaFormular = String.Format("V</bot/Rd,max/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c,ETA") + " = " + Format(preFactor, "0.0#") + Me.Dot + Me.V((results.InnerPerimeter.VRdc / results.InnerPerimeter.CRdc * results.InnerPerimeter.CRdc_VRdMax), locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/> = " + Format(results.VRdMaxPreFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If

        End Select

        Dim deltaFormular1 = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
        ' For codes other than ETAD, an extra note with VRdmax_u0 appears when that value is below
        ' BetaFactor·VEd while VRdc still reaches VEd_x_BetaFactor. Example: BetaFactor·VEd 600,
        ' VRdmax_u0 550 and VRdc 620 print the note.
        If Me.Pos.Common.DesignCode <> "ETAD" AndAlso results.VRdmax_u0 < results.BetaFactor * Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) And results.InnerPerimeter.VRdc >= results.VEd_x_BetaFactor Then
          .OutTextRow(False)
          PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit) + " " + CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol), True)
          .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.ThePunchingShearResistanceWithoutShearRein,
                                              results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)),
                                            CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol))
          .OutTextRow(False)
        End If

        ' The VRdmax formula, its comparison sign and the BetaFactor-scaled VEd go on one line.
        PrintLine(g, deltaFormular, deltaErg, deltaFormular1)
      End If

      ' With no reinforcement required and no error, this branch prints the non-ETAD web-crushing
      ' limit, the verdict and optional ratio and bond notes. Returning False then ends the
      ' caller's body.
      If Not results.IsReinforcementRequired And results.ErrorID = 0 Then

        If Pos.Common.DesignCode <> "ETAD" Then
          .OutTextRow(False)
          .OutTextMultiRowf(g, My.Resources.InputRessource.MaximumAllowedPunchingShearWebCrushingLimi)
          PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit) + " " + CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol), True)
        End If

        .OutTextRow(False)
        .LineRow(g)
        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
        .LineRow(g)
        ' The ratio note uses a strict greater-than, so Rho equal to MaxRho prints nothing.
        If results.Rho > results.MaxRho Then .OutTextRow(g, My.Resources.InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
        If Pos.Geometry.Slab.SlabType = SlabTyp.PrefabricatedSlab Then .OutTextRow(g, My.Resources.InputRessource.BondVerification)
        Return False
      ElseIf VEd > results.InnerPerimeter.VRdmax Or Not results.ErrorID = 0 Then
        .OutTextRow(False)
        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)
        PrintErrors(g, results)
        Return False
      End If
      ' Fatigue at the control perimeter follows only after a successful proof and only when
      ' dynamic loads were calculated.
      If results.IsDynamicsCalculated Then
        .OutTextRow(False)
        Me.PrintDynLoadUCrit(g, results)
      End If
    End With

    Return True
  End Function

  ''' <summary>
  ''' Outer-perimeter proof. VEd here is scaled by BetaRed, not BetaFactor, so it differs from the
  ''' VEd in the inner proofs.
  ''' </summary>
  Protected Overridable Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As IETAResults)

    Dim deltaErg = " "c
    Dim formularlsw = String.Empty
    Dim deltaFormular = String.Empty

    With Me.PageFrame
      Dim VEd = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaRed
      .OutTextRow(False)
      .OutTextRowf(g, Me.U(My.Resources.InputRessource.AtTheOuterPerimeter) + Me.V(" u", "out"))
      ' For ErrorID 1020 a message formatted with 5.5 replaces the proof. Exit Sub also skips the
      ' fatigue block and the closing blank row.
      If results.ErrorID = 1020 Then
        .OutTextRow(False)
        .OutTextRow(g, String.Format(My.Resources.InputRessource.Ls000DTheAllowableTensionInTheOuterPerimeterIsExceeded, 5.5))
        Exit Sub
      End If

      ' Without IsUaRequired only the no-proof note is printed. The fatigue block below still runs
      ' if dynamics were calculated.
      If results.IsUaRequired Then
        Me.PrintUReq(g, results.OuterPerimeter)

        If results.PerimeterType <> results.OuterPerimeter.PerimeterType Then
          ' The perimeter-type note is written at the frame's current X on the current row, not on
          ' a fresh row.
          .OutTextRowf(g, .Current.X, .Row, ": " + GetFormatCalculatedAsPerimeterTypeString(results.OuterPerimeter.PerimeterType))
        End If

        Me.PrintLsReq(g, results.OuterPerimeter)

        ' An area up to 0.001 is treated as none and not printed.
        If results.OuterPerimeter.Acrit_lsw > 0.001 Then
          If results.PerimeterType <> results.OuterPerimeter.PerimeterType_Acrit Then
            PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheShearReinforcedZone, "A</bot/lsw/>"), String.Empty, V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##") + String.Format(" ({0})", My.Resources.InputRessource.InternalColumn), True)
          Else
            PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheShearReinforcedZone, "A</bot/lsw/>"), String.Empty, V(results.OuterPerimeter.Acrit_lsw, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
          End If
        End If

        ' The beta symbol markup is reused in the outer-perimeter formulas and in the VEd text.
        Dim longEd = "</sym/b/>"

        If String.Equals(Pos.Common.DesignCode, "ETAD") Then
          PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,out,1")) + " " + V("C", "Rd,c,out"), String.Empty, String.Empty, results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
        Else
          PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,out,1")), "C", "Rd,c,out", results.OuterPerimeter.CRdc_a.ToString("0.00#"), String.Empty)
        End If

        ' In every branch the vmin lines take vmin_Factor from InnerPerimeter, while the
        ' capacities come from OuterPerimeter.
        Select Case Pos.Geometry.Slab.SlabType
          Case SlabTyp.BottomPlate
            PrintLine(g, V("v", "Rd,c,out 1"), "C</bot/Rd,c,out/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            PrintLine(g, V("v", "Rd,c,out 2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2"), V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

            deltaErg = Me.GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, VEd)
            deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + longEd)

            ' With UseBottomPlateWithBETA_red, the formula shows the beta symbol on the Delta VEd
            ' term and the soil term; otherwise neither carries it.
            If results.OuterPerimeter.UseBottomPlateWithBETA_red Then
              PrintLine(g, V("V", "Rd,c,out") + "+ " + longEd + Me.Dot + "</SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {" + V("v", "Rd,c,out 1") + "; " + V("v", "Rd,c,out 2") + "} " + Dot + V("u", "out, prov") + Dot + "d + " + V("A", "lsw") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + Dot + longEd + " = " + V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
            Else
              PrintLine(g, V("V", "Rd,c,out") + "+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {" + V("v", "Rd,c,out 1") + "; " + V("v", "Rd,c,out 2") + "} " + Dot + V("u", "out, prov") + Dot + "d + " + V("A", "lsw") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
            End If
          Case SlabTyp.SingleFoundation
            PrintLine(g, V("v", "Rd,c,out 1"), "C</bot/Rd,c,out/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            PrintLine(g, V("v", "Rd,c,out 2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2"), V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            deltaErg = Me.GetCompareChar(results.OuterPerimeter.VRdc_aAddDeltaVEd, VEd)
            deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + longEd)

            If Pos.Loads.StaticLoad.IsSigma0Auto Then
              formularlsw = V("V", "Rd,c,out") + "+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {" + V("v", "Rd,c,out,1") + "; " + V("v", "Rd,c,out,2") + "} " + Dot + V("u", "out, prov") + Dot + "d / (1 − A</BOT/lsw/>/A) = " + Me.V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
            Else
              formularlsw = V("V", "Rd,c,out") + "+ </SYM/D/>V</BOT/Ed,out/> = </ITA/max/> {" + V("v", "Rd,c,out,1") + "; " + V("v", "Rd,c,out,2") + "} " + Dot + V("u", "out, prov") + Dot + "d + " + V("A", "lsw") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
            End If

            PrintLine(g, formularlsw, deltaErg, deltaFormular)
          Case Else
            PrintLine(g, V("v", "Rd,c,out,1"), "C</bot/Rd,c,out/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>", V(results.OuterPerimeter.vRdc_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            PrintLine(g, V("v", "Rd,c,out,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2"), V(results.OuterPerimeter.vmin_a_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
            deltaErg = Me.GetCompareChar(results.OuterPerimeter.VRdc_a, VEd)
            deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + longEd)
            PrintLine(g, V("V", "Rd,c,out") + " = </ITA/max/> {" + V("v", "Rd,c,out,1") + "; " + V("v", "Rd,c,out,2") + "} " + Dot + V("u", "out, prov") + Dot + "d = " + V(results.OuterPerimeter.VRdc_aAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)

        End Select
      Else
        .OutTextRow(False)
        .OutTextRow(g, My.Resources.InputRessource.NoProofOutsideRequired)
      End If
    End With

    ' Runs for both outcomes of IsUaRequired, but not after the ErrorID 1020 exit.
    If results.IsDynamicsCalculated Then
      Me.PageFrame.OutTextRow(False)
      Me.PrintDynLoadUA(g, results)
    End If
    Me.PageFrame.OutTextRow(False)

  End Sub

  ''' <summary>
  ''' Variant of the control-perimeter proof that PrintCalculation uses when no reinforcement is
  ''' required and no error is set. It follows the same steps and return rules. It reads the inner
  ''' perimeter's own values (vRdc1_m2 and VRdcAddDeltaVEd) and uses a different heading text.
  ''' </summary>
  Protected Overridable Function printInnerPerimeterHDBCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
    Dim deltaErg = " "c
    Dim deltaFormular = String.Empty
    Dim formularlsw = String.Empty

    With Me.PageFrame

      Me.UIndex = "1"
      Dim VEd As Double = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) * results.BetaFactor

      If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Or Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then Me.UIndex = String.Empty

      ' The heading shows u with the current UIndex, which is empty for bottom plates and single
      ' foundations.
      .OutTextRowf(g, Me.U(My.Resources.InputRessource.AtTheControlPerimeter) + Me.V(" u", Me.UIndex))
      If results.PerimeterType <> results.InnerPerimeter.PerimeterType Then
        .OutTextRowf(g, GetFormatCalculatedAsPerimeterTypeString(results.InnerPerimeter.PerimeterType))
      End If

      Select Case Pos.Geometry.Slab.SlabType
        Case SlabTyp.CastInSituSlab, SlabTyp.PrefabricatedSlab
          Dim formula = F(results.InnerPerimeter.u0 / results.d_crit, locAppMeasureUnit.MainLinearUnit)
          Dim u0ad = New ASFrame.Formula.Operation() With {
            .Operand1 = New ASFrame.Formula.VarnameOperand() With {.Name = "u", .Index = "0"},
            .Operator = "/",
           .Operand2 = New ASFrame.Formula.VarnameOperand() With {.Name = locVarNameService.Items("Slab.dm").Name, .Index = locVarNameService.Items("Slab.dm").Index}
          }
          PrintLine(g, My.Resources.InputRessource.AppliedColumnPerimeter, u0ad, formula, True)
      End Select

      If Pos.Geometry.Column.PenetrationDepth(Linear.mm) > 0.1 Then _
          PrintLine(g, My.Resources.InputRessource.EffectiveStaticHeight, String.Format("{0} − {1}</BOT/{2}/>", locVarNameService.Items("Slab.dm").Name, locVarNameService.Items("Column.PenetrationDepth").Name, locVarNameService.Items("Column.PenetrationDepth").Index), "", results.d_crit.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit)), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol)

      If results.InnerPerimeter.ls_ACrit > 0.1 Then
        Dim formular3 = String.Empty
        If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then
          If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
            formular3 = String.Format(" ({0})", My.Resources.InputRessource.Iterative)
          Else
            formular3 = String.Format(" ({0:0.0} d)", 1)
          End If
        End If

        PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.DistanceToTheControlPerimeter, "a</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True) + formular3, True)

        If results.PerimeterType <> results.InnerPerimeter.PerimeterType_Acrit Then
          PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheCriticalPerimeter, "A</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##") + String.Format(" ({0})", My.Resources.InputRessource.InternalColumn), True)
        Else
          PrintLine(g, String.Format("{0} {1}", My.Resources.InputRessource.AreaInsideTheCriticalPerimeter, "A</bot/crit/>"), String.Empty, V(results.InnerPerimeter.ACrit, locAppMeasureUnit.SoilPressureSurfaceUnit, True, "0.00##"), True)
        End If

        PrintLine(g, String.Format("{0} ({1})", V("u", Me.UIndex), V(results.InnerPerimeter.ls_ACrit, locAppMeasureUnit.MainLinearUnit, True)),
                  String.Empty, V(results.InnerPerimeter.ucrit_ls_ACrit, locAppMeasureUnit.MainLinearUnit, True), True)
      Else
        PrintLine(g, V("u", Me.UIndex),
                  String.Empty, V(results.InnerPerimeter.u1, locAppMeasureUnit.MainLinearUnit, True), True)
      End If

      PrintLine(g, "k", "</ITA/min/> { 1 + </sqr/2/>200/d[mm] </sqr/E/> ; 2 }", results.kappa.ToString("0.00"), True)

      If Pos.Common.DesignCode = "ETAD" Then
        PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorOfDINEN199211NA201304, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
      Else
        PrintLine(g, String.Format(My.Resources.InputRessource.PrefactorFor_Format, V("v", "Rd,c,1")), "C", "Rd,c", results.InnerPerimeter.CRdc.ToString("0.00#"), String.Empty)
      End If

      Select Case Pos.Geometry.Slab.SlabType
        Case SlabTyp.BottomPlate
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>" + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2") + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          deltaErg = GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, VEd)
          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))

          If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then

            PrintLine(g, V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
          Else
            PrintLine(g, V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + 0.5.ToString("0.0") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
          End If

        Case SlabTyp.SingleFoundation
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>" + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2") + Dot + "2d/a</bot/crit/>", V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          deltaErg = GetCompareChar(results.InnerPerimeter.VRdcAddDeltaVEd, VEd)

          If Pos.Loads.StaticLoad.IsSigma0Auto Then
            formularlsw = V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d / (1 − A</BOT/crit/>/A) = " + Me.V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
          Else
            formularlsw = V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d + " + Me.S("b") + Dot + V("A", "crit") + Dot + V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + V(results.InnerPerimeter.VRdcAddDeltaVEd, locAppMeasureUnit.PointloadUnit, True)
          End If

          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
          PrintLine(g, formularlsw, deltaErg, deltaFormular)
        Case Else
          PrintLine(g, V("v", "Rd,c,1"), "C</bot/Rd,c/>" + Dot + "k" + Dot + "(100" + Dot + "</sym/#114/></bot/l/>" + Dot + "f</bot/ck/>)</top/1/3/>", V(results.InnerPerimeter.vRdc1_m2, locAppMeasureUnit.DistributedloadUnit, True), True)
          PrintLine(g, V("v", "Rd,c,2"), V("v", "min") + String.Format(" = {0:0.0000}/", results.InnerPerimeter.vmin_Factor) + V(Me.S("g"), "C") + Dot + "k" + Me.T("3/2") + Dot + V("f", "ck") + Me.T("1/2"), V(results.InnerPerimeter.vmin_m2, locAppMeasureUnit.DistributedloadUnit, True), True)

          ' For other slab types the sign compares plain InnerPerimeter.VRdc with VEd.
          deltaErg = GetCompareChar(results.InnerPerimeter.VRdc, VEd)
          deltaFormular = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
          PrintLine(g, V("V", "Rd,c") + " = </ITA/max/> {" + V("v", "Rd,c,1") + "; " + V("v", "Rd,c,2") + "} " + Dot + V("u", Me.UIndex) + Dot + "d = " + V(results.InnerPerimeter.VRdc, locAppMeasureUnit.PointloadUnit, True), deltaErg, deltaFormular)
      End Select

      ' For ETAD the VRdmax prefactor line appears only when it differs from CRdc by more than
      ' 0.0001, for example 0.18 against 0.12.
      If Me.Pos.Common.DesignCode = "ETAD" AndAlso Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
        PrintLine(g, String.Format(String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max/>", "C</bot/Rd,c/>")), String.Empty, results.InnerPerimeter.CRdc_VRdMax.ToString("0.00#"), True)
      End If

      If results.IsReinforcementRequired Then
        ' preFactor and this sign feed the final VRdmax line printed after the slab-type branches.
        deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, results.VEd_x_BetaFactor)
        Dim preFactor = results.VRdMaxPreFactor
        Select Case Pos.Geometry.Slab.SlabType
          Case SlabTyp.BottomPlate
            If Me.Pos.Common.DesignCode = "ETAD" Then
              PrintLine(g, String.Format(String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max/>", "C</bot/Rd,c/>")), String.Empty, 0.12.ToString("0.00"), True)
            End If


            deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, VEd)
            If CType(Pos.Options.Current, ETAOption).IsSoilPressureIterative Then
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(preFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(preFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + 0.5.ToString("0.0") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If
          Case SlabTyp.SingleFoundation
            If Me.Pos.Common.DesignCode = "ETAD" And (results.ShearSlenderness > 2) Then

              PrintLine(g, String.Format(String.Format(My.Resources.InputRessource.PrefactorForX0ToETA120454X1, "V</bot/Rd,max/>", "C</bot/Rd,c/>")), String.Empty, 0.12.ToString("0.00"), True)
            End If


            deltaErg = Me.GetCompareChar(results.InnerPerimeter.VRdmax, VEd)
            If Pos.Loads.StaticLoad.IsSigma0Auto Then
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(preFactor, "0.0#") + Me.Dot + "(" + Me.V("V", "Rd,c") + "/ (1 − A</BOT/crit/>/A)) = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/>" + "+ " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Format(preFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + "+ " + Me.S("b") + Me.Dot + Me.V("A", "crit") + Me.Dot + Me.V(locVarNameService.Items("StaticLoad.Sigma0").Name, locVarNameService.Items("StaticLoad.Sigma0").Index) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If


          Case Else

            If Me.Pos.Common.DesignCode = "ETAD" AndAlso Math.Abs(results.InnerPerimeter.CRdc - results.InnerPerimeter.CRdc_VRdMax) > 0.0001 Then
              deltaFormular = String.Format("V</bot/Rd,max/> = " + Format(preFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c,ETA") + " = " + Format(preFactor, "0.0#") + Me.Dot + Me.V((results.InnerPerimeter.VRdc / results.InnerPerimeter.CRdc * results.InnerPerimeter.CRdc_VRdMax), locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            Else
              deltaFormular = String.Format("V</bot/Rd,max/> = " + Format(preFactor, "0.0#") + Me.Dot + Me.V("V", "Rd,c") + " = " + Me.V(results.InnerPerimeter.VRdmax, locAppMeasureUnit.PointloadUnit, True))
            End If

        End Select

        Dim deltaFormular1 = String.Format(Me.V(VEd, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))
        ' Same condition as in the general inner proof, and skipped for ETAD.
        If Me.Pos.Common.DesignCode <> "ETAD" AndAlso results.VRdmax_u0 < results.BetaFactor * Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit) And results.InnerPerimeter.VRdc >= results.VEd_x_BetaFactor Then
          .OutTextRow(False)
          PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit) + " " + CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol), True)
          .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.ThePunchingShearResistanceWithoutShearRein,
                             results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)),
                             CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol))
          .OutTextRow(False)
        End If

        PrintLine(g, deltaFormular, deltaErg, deltaFormular1)
      End If

      ' PrintCalculation calls this variant only under the same condition, so from there the
      ' method normally ends here with False after printing the verdict.
      If Not results.IsReinforcementRequired And results.ErrorID = 0 Then

        If Pos.Common.DesignCode <> "ETAD" Then
          .OutTextRow(False)
          .OutTextMultiRowf(g, My.Resources.InputRessource.MaximumAllowedPunchingShearWebCrushingLimi)
          PrintLine(g, results.VRdmax_u0_Formula, "", results.VRdmax_u0.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit) + " " + CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol), True)
        End If

        .OutTextRow(False)
        .LineRow(g)
        .OutTextRow(g, My.Resources.InputRessource.NoShearReinforcementRequired)
        .LineRow(g)
        If results.Rho > results.MaxRho Then .OutTextRow(g, My.Resources.InputRessource.FollowingApprovalZ151213AndBook525DAfStb1054)
        If Pos.Geometry.Slab.SlabType = SlabTyp.PrefabricatedSlab Then .OutTextRow(g, My.Resources.InputRessource.BondVerification)
        Return False
      ElseIf VEd > results.InnerPerimeter.VRdmax Or Not results.ErrorID = 0 Then
        .OutTextRow(False)
        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)
        PrintErrors(g, results)
        Return False
      End If
      If results.IsDynamicsCalculated Then
        .OutTextRow(False)
        Me.PrintDynLoadUCrit(g, results)
      End If
    End With
    Return True
  End Function

  ''' <summary>
  ''' Prints the provided outer perimeter UAvailable with the u_out,prov label.
  ''' </summary>
  Protected Overrides Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As Calculation.Perimeter.IOuterPerimeterResultEC2(Of SOLRITO.Contracts.EnumDictionary.PerimeterType))
    PrintLine(g, V("u", "out, prov"), String.Empty, V(perimeter.UAvailable, locAppMeasureUnit.MainLinearUnit, True), True)
  End Sub

  ''' <summary>
  ''' Prints the provided length LsAvailable with the l_s,prov label.
  ''' </summary>
  Protected Overrides Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As Calculation.Perimeter.IOuterPerimeterResultEC2(Of SOLRITO.Contracts.EnumDictionary.PerimeterType))
    PrintLine(g, V("l", "s, prov"), String.Empty, V(perimeter.LsAvailable, locAppMeasureUnit.MainLinearUnit, True), True)
  End Sub

  ''' <summary>
  ''' Fatigue check at the control perimeter. Both values are rounded to two decimals before the
  ''' difference, and the difference is rounded again, so values that agree to two decimals print =.
  ''' Example: 0.456 and 0.454 round to 0.46 and 0.45, Delta is 0.01, and the sign is &gt;.
  ''' </summary>
  Protected Sub PrintDynLoadUCrit(ByRef g As Graphics, ByRef results As IETAResults)
    Dim DeltaErg As Char
    Dim DeltaF1 As String
    Dim DeltaF2 As String

    Dim Delta = Math.Round(Math.Round(results.DynUCritValue1, 2) - Math.Round(results.DynUCritValue2, 2), 2)
    If Delta < 0 Then
      DeltaErg = "<"
    ElseIf Delta > 0 Then
      DeltaErg = ">"
    Else : DeltaErg = "="
    End If
    DeltaF1 = "</sym/b/>" + Me.Dot + "V</bot/Ed,max/>" + "/V</bot/Rd,c/> = " + results.DynUCritValue1.ToString("0.00")

    ' The text shows the min{0.5 + 0.45·...; 0.9} form. The number left of it is DynUCritValue2
    ' from the results, not computed here.
    DeltaF2 = results.DynUCritValue2.ToString("0.00") + " = </ITA/min/> { " + Format(0.5, "0.0") + " + " + Format(0.45, "0.00") + Me.Dot + "</sym/b/>" + Me.Dot + "V</bot/Ed,min/> / V</bot/Rd,c/> ; " + Format(0.9, "0.0") + " }"

    _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheControlPerimeter))
    PrintLine(g, DeltaF1, DeltaErg, DeltaF2)
    ' Only > leads to the required-reinforcement note; = and < print the non-structural note.
    If DeltaErg = ">" Then
      _PageFrame.OutTextRow(g, My.Resources.InputRessource.PunchingShearReinforcementRequiredForFatigueVerification)
    Else
      _PageFrame.OutTextRow(g, My.Resources.InputRessource.NonStructuralPunchingShearReinforcementDueToFatigue)
    End If

  End Sub

  ''' <summary>
  ''' ETA: There are layers without shear reinforcement, which don´t reach the minrho
  ''' </summary>
  Protected Overrides Function PrintRoh_LT_MinRoh_NA9_3_1_1(ByVal g As Graphics, ByVal results As IReinforcementRatioResult) As Boolean
    ' CType throws InvalidCastException if results does not implement IETAResults.
    Dim etaResults = CType(results, IETAResults)
    ' MinRho is rounded to two decimals and compared with a 0.0001 tolerance. Example: MinRho
    ' 0.253 rounds to 0.25, and Rho 0.25 gives 0.25 > 0.2501, false, so nothing is printed and
    ' False is returned.
    If Math.Round(etaResults.MinRho_NA9_3_1_1, 2) > results.Rho + 0.0001 Then
      With Me._PageFrame
        .OutTextRow(False)
        Dim formel() As String
        ' The ratio times dm in cm gives an area per metre: ratio 0.25 and dm 20 cm give 5 cm²/m.
        ' Visual Basic strings have no escapes, so the two-character \n markers are turned into |
        ' and split. Each part, and each part split by a | already in the text, becomes a separate
        ' row.
        formel = String.Format(My.Resources.InputRessource.ForCoveringMminimumReinforementNA9_3_1_1,
                               etaResults.MinRho_NA9_3_1_1,
                               etaResults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm),
                               etaResults.MinRho_NA9_3_1_1,
                               etaResults.MinRho_NA9_3_1_1 * Pos.Geometry.Slab.dm.Value(Linear.cm),
                               "cm²/m").Replace("\n", "|").Split("|"c)

        For ix = 0 To formel.Length - 1
          .OutTextRowf(g, formel(ix))
        Next ix
        .OutTextRow(False)
        .LineRow(g)
        .OutTextRowf(g, My.Resources.InputRessource.ProofOfPunchingShearResistanceNotRealised)
        .LineRow(g)
      End With
      ' True tells the caller that the failure block has been printed and the body should stop.
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Prints beta_red for UnitCase 4 and 7 with the 15·d form, and for 2, 3 and 6 with the 20·d
  ''' form. UnitCase 1 and 5 exit, and other cases print nothing. The printed value is BetaRed from
  ''' the results.
  ''' </summary>
  Protected Sub PrintBetaRed(ByRef g As Graphics, results As IETAResults)
    Select Case Pos.Common.UnitCase
      Case 1, 5 : Exit Sub
      Case 4, 7
        PrintLine(g, String.Format("</sym/b/></bot/red/>"), "</ITA/max/> { </sym/b/> / (" + Format(1.2, "0.0") + " + </sym/b/>" + Me.Dot + "l</bot/s, prov/>/(15" + Me.Dot + "d)) ; " + Format(1.1, "0.0") + " }", results.BetaRed.ToString("0.00"), True)
      Case 2, 3, 6
        PrintLine(g, String.Format("</sym/b/></bot/red/>"), "</ITA/max/> { </sym/b/> / (" + Format(1.2, "0.0") + " + </sym/b/>" + Me.Dot + "l</bot/s, prov/>/(20" + Me.Dot + "d)) ; " + Format(1.1, "0.0") + " }", results.BetaRed.ToString("0.00"), True)
    End Select
  End Sub


  ''' <summary>
  ''' Fatigue at the outer perimeter. It prints the heading, the beta_dyn,red line, then the same
  ''' two-decimal comparison as PrintDynLoadUCrit, but without a follow-up note.
  ''' </summary>
  Protected Sub PrintDynLoadUA(ByRef g As Graphics, ByRef results As IETAResults)
    Dim DeltaErg As Char
    Dim DeltaF1 As String
    Dim DeltaF2 As String

    _PageFrame.OutTextRowf(g, String.Format("</unl/{0} {1}/>", My.Resources.InputRessource.FatigueDesign, My.Resources.InputRessource.AtTheOuterPerimeter))

    PrintBetaDynRed(g, results)
    Dim Delta = Math.Round(Math.Round(results.DynUaValue1, 2) - Math.Round(results.DynUaValue2, 2), 2)

    If Delta < 0 Then
      DeltaErg = "<"
    ElseIf Delta > 0 Then
      DeltaErg = ">"
    Else : DeltaErg = "="
    End If
    DeltaF1 = "</sym/b/></bot/dyn, red/>" + Me.Dot + "V</bot/Ed,max/> / V</bot/Rd,c,out/> = " + results.DynUaValue1.ToString("0.00")
    DeltaF2 = results.DynUaValue2.ToString("0.00") + " = </ITA/min/> { " + Format(0.5, "0.0") + " + " + Format(0.45, "0.00") + Me.Dot + "</sym/b/></bot/dyn, red/>" + Me.Dot + "V</bot/Ed,min/> / V</bot/Rd,c,out/> ; " + Format(0.9, "0.0") + " }"

    PrintLine(g, DeltaF1, DeltaErg, DeltaF2)

  End Sub

  Protected Sub PrintBetaDynRed(ByRef g As Graphics, ByRef results As IETAResults)

    ' The formula text depends on the dynamic basis stored in the results, and basis values not
    ' listed print nothing. Under MaxQdynValueTime, UnitCase 4 and 7 show factor 0.2 and all
    ' others 0.15.
    Select Case results.BaseDyn
      Case QdynBasis.MaxQdynValueTime

        Select Case Pos.Common.UnitCase
          Case 4, 7
            PrintLine(g, String.Format("</sym/b/></bot/dyn, red/>"), "</ITA/max/> { " + Format(1.17, "0.00") + Me.Dot + "</sym/b/></bot/dyn/>/(1+" + Format(0.2, "0.00") + Me.Dot + "l</bot/s/>/d</bot/m/>) ; " + Format(1, "0.0") + " }", results.BetaDynRed.ToString("0.00") + " " + My.Resources.InputRessource.HDBApproval, True)
          Case Else
            PrintLine(g, String.Format("</sym/b/></bot/dyn, red/>"), "</ITA/max/> { " + Format(1.17, "0.00") + Me.Dot + "</sym/b/></bot/dyn/>/(1+" + Format(0.15, "0.00") + Me.Dot + "l</bot/s/>/d</bot/m/>) ; " + Format(1, "0.0") + " }", results.BetaDynRed.ToString("0.00") + " " + My.Resources.InputRessource.HDBApproval, True)
        End Select

      Case QdynBasis.KombiBetaDynTime
        ' This basis shows BetaDynRed inside the formula as well as in the result column.
        PrintLine(g, String.Format("</sym/b/></bot/dyn, red/>"), "</ITA/max/> { " + Format(results.BetaDynRed, "0.00") + "/(1+" + Format(0.1, "0.00") + Me.Dot + "l</bot/s/>/d</bot/m/>) ; " + Format(1.1, "0.0") + " }", results.BetaDynRed.ToString("0.00") + " (Heft 525)", True)
      Case QdynBasis.MaxvalueTime
        PrintLine(g, String.Format("</sym/b/></bot/dyn, red/>"), "</sym/b/></bot/dyn/>", results.BetaDynRed.ToString("0.00"), True)
    End Select

  End Sub

  ''' <summary>
  ''' results is only checked for Nothing; the printed texts are fixed resources.
  ''' </summary>
  Protected Sub PrintComment_DIN4149(ByRef g As Graphics, ByRef results As IETAResults)
    Dim DeltaFormular As String = String.Empty

    If results Is Nothing Then Exit Sub

    With Me.PageFrame
      .OutTextRow(False)
      .OutTextRow(g, My.Resources.InputRessource.StructuralPunchingShearReinforcementAccToDIN4149SeismicDesign)
      .OutTextMultiRowf(g, My.Resources.InputRessource.ToCarryTheAlternatingMomentsAndToEnsure)

    End With
  End Sub

  ''' <summary>
  ''' Prints the flexural reinforcement in the form it was entered, plus ρ compared with MaxRho,
  ''' and the shear slenderness for single foundations.
  ''' </summary>
  Protected Overrides Sub PrintReinforcement(ByRef g As Graphics)
    ' Everything below needs static results. With Nothing the section prints nothing.
    Dim results = Me.GetStaticResults
    If Not results Is Nothing Then
      Dim FStab As String
      Dim FErg As String
      Dim lsw As String

      ' Compares two values after rounding both to two decimals. Example: 1.004 and 1.0 both give
      ' 1.00, so " = " is returned. 1.006 gives 1.01 and " > ".
      Dim mySignFunction As Func(Of Double, Double, String) =
        Function(value1 As Double, value2 As Double) As String
          Dim _returnvalue As String
          Dim _value1 = Math.Round(value1, 2)
          If _value1 < Math.Round(value2, 2) Then
            _returnvalue = " < "
          ElseIf _value1 > Math.Round(value2, 2) Then
            _returnvalue = " > "
          Else
            _returnvalue = " = "
          End If

          Return _returnvalue
        End Function

      ' RhoProvider is cast to the type that matches the input option, and a mismatch throws
      ' InvalidCastException.
      Select Case Pos.Geometry.Slab.ReinforcementInputOptionIndex
        Case EInputOptionsReinforcement.Area
          FStab = CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.reinfArea).asX(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
          FErg = CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit).Symbol + "/m"
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoX")) +
                      " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") + " %)"
          PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asX").Name, locVarNameService.Items("reinfArea.asX").Index, FStab, FErg + " " + lsw)
          FStab = CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.reinfArea).asY(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoY")) +
          " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") + " %)"
          PrintLine(g, My.Resources.InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asY").Name, locVarNameService.Items("reinfArea.asY").Index, FStab, FErg + " " + lsw)
          FStab = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
          FErg = "%"
          ' The overall ratio is printed with its relation to MaxRho, for example 1.20 % < 1.50 %.
          FErg += mySignFunction(Pos.Geometry.Slab.RhoProvider.GetRoh, results.MaxRho) + F(results.MaxRho, "0.00") + " %"
          PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, FStab, FErg)

        Case EInputOptionsReinforcement.BarCountAndDiameter
          FStab = CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarCountAndDiameter).BarCountX.ToString + " </SYM/#198/>" + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarCountAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
          FErg = String.Empty
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoX")) +
          " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") + " %)"
          PrintLine(g, String.Format("{0} x {1} {2}", My.Resources.InputRessource.CountXY, My.Resources.InputRessource.DiameterXY, My.Resources.InputRessource.InTheXDirection), String.Empty, String.Empty, FStab, FErg + " " + lsw)
          FStab = CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarCountAndDiameter).BarcountY.ToString + " </SYM/#198/>" + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarCountAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoY")) +
                      " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") + " %)"
          PrintLine(g, String.Format("{0} x {1} {2}", My.Resources.InputRessource.CountXY, My.Resources.InputRessource.DiameterXY, My.Resources.InputRessource.InTheYDirection), String.Empty, String.Empty, FStab, FErg + " " + lsw)
          FStab = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
          FErg = "%"
          FErg += mySignFunction(Pos.Geometry.Slab.RhoProvider.GetRoh, results.MaxRho) + F(results.MaxRho, "0.00") + " %"
          PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, FStab, FErg)

        Case EInputOptionsReinforcement.BarDistanceAndDiameter
          FStab = "</SYM/#198/>" + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarDistanceAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) + " / " + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarDistanceAndDiameter).BarDistanceX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
          FErg = CType(locAppMeasureUnit.SlabLinearUnit, MeasurementUnit).Symbol
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoX")) +
                      " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohX, "0.00") + " %)"
          PrintLine(g, String.Format("{0} / {1}", My.Resources.InputRessource.DiameterXY, My.Resources.InputRessource.DistanceXY), String.Empty, String.Empty, FStab, FErg + " " + lsw)
          FStab = "</SYM/#198/>" + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarDistanceAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit)) + " / " + CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.BarDistanceAndDiameter).BarDistanceY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))
          lsw = "(" + V(locVarNameService.Items("rhoSimple.RhoY")) +
          " = " + F(Pos.Geometry.Slab.RhoProvider.GetRohY, "0.00") + " %)"

          PrintLine(g, String.Format("{0} / {1}", My.Resources.InputRessource.DiameterXY, My.Resources.InputRessource.DistanceXY), String.Empty, String.Empty, FStab, FErg + " " + lsw)
          FStab = F(Pos.Geometry.Slab.RhoProvider.GetRoh, "0.00")
          FErg = "%"
          FErg += mySignFunction(Pos.Geometry.Slab.RhoProvider.GetRoh, results.MaxRho) + F(results.MaxRho, "0.00") + " %"
          PrintLine(g, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, FStab, FErg)

        Case EInputOptionsReinforcement.Ratio
          ' The ratio case shows asX = asY as one area: RhoX times dm in cm gives cm², converted
          ' to the display unit. For example, 0.5 % with dm 20 cm gives 10 cm²/m.
          FStab = CType(Pos.Geometry.Slab.RhoProvider, SOLRITO.Project.rhoSimple).Rho.ToString("0.0##")

          lsw = "(" + V(locVarNameService.Items("reinfArea.asX").Name, locVarNameService.Items("reinfArea.asX").Index) +
            " = " + V(locVarNameService.Items("reinfArea.asY").Name, locVarNameService.Items("reinfArea.asY").Index) +
            " = " + F(SellaVia.Measurement.Surface.Convert(Pos.Geometry.Slab.RhoProvider.GetRohX * Pos.Geometry.Slab.dm.Value(Linear.cm), Surface.cm2, locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit)) +
            " " + CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit).Symbol + "/m)"
          FErg = "%"
          ' Written directly with tab markers instead of PrintLine, at the tabDescription and
          ' tabVarname positions. Placeholders 8 and 9 put the comparison with MaxRho in
          ' parentheses after the symbol.
          _PageFrame.OutTextRowf(g, String.Format("{3}</TAB/{0}/>{4}</BOT/{5}/> ({8}{9} %)</TAB/{1}/>=</TAB/{2}/>{6} {7}", tabDescription, tabVarname, ar, My.Resources.InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, FStab, FErg + " " + lsw, mySignFunction(Pos.Geometry.Slab.RhoProvider.GetRoh, results.MaxRho), results.MaxRho.ToString("0.0##")))
      End Select

      ' Shear slenderness is printed only for single foundations.
      If Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation AndAlso Not results Is Nothing Then
        PrintLine(g, My.Resources.InputRessource.ShearSlenderness, "a</BOT+SYM/l/>/d", String.Empty, results.ShearSlenderness.ToString("0.0#"), "")

      End If

    End If

  End Sub

  ''' <summary>
  ''' Prints the combined concrete-plus-steel resistance on one row and compares VRdcs_total with
  ''' VEd_x_BetaFactor. The constants in the text are display only; the value comes from the
  ''' results.
  ''' </summary>
  Protected Overridable Sub PrintVRdcs(g As Graphics, results As IETAResults)
    With Me.PageFrame
      .OutTextRow(False)
      Dim deltaErg = Me.GetCompareChar(results.VRdcs_total, results.VEd_x_BetaFactor)
      Dim deltaFormular = String.Format(Me.V(results.VEd_x_BetaFactor, locAppMeasureUnit.PointloadUnit, True) + " = " + Me.V("V", "Ed") + Me.Dot + Me.S("b"))

      .OutTextRowf(g, String.Format("V</BOT/Rd,c+s/> = {0}", results.VRdcs_PreFactorVRdc.ToString("0.0##")) + Me.Dot + "V</BOT/Rd,c/>" + "+ (" + String.Format("{0}", 3.2.ToString("0.0")) + String.Format("{0}n</BOT/1/> + ", Me.Dot) + String.Format("{0}", 1.6.ToString("0.0")) + String.Format("{0}n</BOT/2/>)", Me.Dot) + Me.Dot + "∅</TOP/2/></BOT/sw/>" + Me.Dot + "f</BOT/ywd/> + " + Me.S("b") + Me.Dot + "</SYM/D/>V</BOT/Ed/> = " + Me.V(results.VRdcs_total, locAppMeasureUnit.PointloadUnit, True) + String.Format(" {0} ", deltaErg) + deltaFormular)
    End With
  End Sub

  ''' <summary>
  ''' Prints the installation hints. Rows written here must stay in step with
  ''' GraphicInfoTextRowCount, whose value also decides whether the bar-extension or bar-length note
  ''' appears.
  ''' </summary>
  Public Overrides Sub PrintGraphicInfoText(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)
    Dim results = Me.GetStaticResults()
    If Not results Is Nothing Then
      With Me.PageFrame
        .OutTextRowf(g, String.Format("</unl/{0}/>", My.Resources.InputRessource.Hints))

        ' The distance between rows shown is half of dm in cm minus 10. For example, dm 60 cm
        ' gives 20 cm.
        .OutTextRow(g, My.Resources.InputRessource.RecommendedWidthOfInstallationRows + " 10 cm, " + My.Resources.InputRessource.DistanceBetweenInstallationRows + String.Format(" {0: 0.#} cm", 0.5 * Pos.Geometry.Slab.dm.Value(Linear.cm) - 10))
        ' Height correction in cm. It is zero up to h = 500 mm and negative above. Example: h 640
        ' mm gives 0.1714… × 140 = 24, divided by 10 is 2.4, so hDelta is −2.4.
        Dim hDelta As Double = -Math.Max(0, 0.17142857142857143 * (Pos.Geometry.Slab.h.Value(Linear.mm) - 500)) / 10
        ' The distance to the first row is 0.3·dm − 10 plus the correction. For example, dm 60 cm
        ' with hDelta −2.4 gives 18 − 10 − 2.4 = 5.6 cm.
        .OutTextRow(g, My.Resources.InputRessource.DistanceBetweenColumnAndFirstInstallationRow + String.Format(" {0: 0.#} cm", 0.3 * Pos.Geometry.Slab.dm.Value(Linear.cm) - 10 + hDelta))
        .OutTextRow(False)


        ' Same condition as the four-row reduction in GraphicInfoTextRowCount. Single foundations and
        ' DIN 4149 loads get no minimum bar-length block.
        If Not (Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Or Pos.Loads.StaticLoad.IsLoadDin4149) Then
          .OutTextMultiRowf(g, String.Format(My.Resources.InputRessource.TheRequiredMinimumBarLengthOf, "l</BOT/x/> = " + results.l_bar_x_Formula, "l</BOT/y/> = " + results.l_bar_y_Formula))

          ' This index is compared with GraphicInfoTextRowCount below. It rises to 6 when the
          ' booklet line is printed.
          Dim _noteRowIndex = 5
          If OptionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value Then
            _noteRowIndex = 6
            .OutTextRowf(g, My.Resources.InputRessource.MinimumBarLengthWasDeterminedAccordingToBooklet6002ndEdition2020)
          End If

          .OutTextRowf(g, String.Format("</ITA/{0}/>", My.Resources.InputRessource.NoteDueToOtherVerificationsDifferentMinimu))

          ' The threshold is 16, or 17 with the booklet option. Example: UnitCase 1 without
          ' options gives a count of 20, and 20 ≥ 16, so the note prints.
          If Me.GraphicInfoTextRowCount >= _noteRowIndex + 11 Then
            ' UnitCase 9 prints the y-direction slab extension and 8 the x-direction. All others
            ' print the bar-length note, extended with the angled-edge sentence when
            ' CheckMarginAngle is true.
            If Me.Pos.Common.UnitCase = 9 Then
              .OutTextRowf(g, String.Format(My.Resources.InputRessource.BarSlabExtensionY, results.l_bar_y_Slablength_Formula))
            ElseIf Me.Pos.Common.UnitCase = 8 Then
              .OutTextRowf(g, String.Format(My.Resources.InputRessource.BarSlabExtensionX, results.l_bar_x_Slablength_Formula))
            Else
              If Me.CheckMarginAngle() Then
                Dim angledEdgesNote = My.Resources.InputRessource.ForAngledSlabEdgesTheMinimumBarLengthWillNotBeUniformInThisCasesTheBarLengthHasToBeCalculatedSeparately
                .OutTextMultiRowf(g, My.Resources.InputRessource.BarLengthCalculatedWithoutTheRequiredDesig + " " + angledEdgesNote, "</ITA/{0}/>")
              Else
                .OutTextMultiRowf(g, My.Resources.InputRessource.BarLengthCalculatedWithoutTheRequiredDesig, "</ITA/{0}/>")
              End If
            End If
          End If

          .OutTextRow(False)
        End If

        ' Saves the graphics state and widens the clip 10 units left of the client area so the
        ' marker can sit in the margin. It draws a 3×3 orange square one row above the current Y,
        ' then restores the previous clip.
        Dim path = g.Save
        g.Clip = New Region(New Rectangle(PageFrame.ClientBound.Left - 10, PageFrame.ClientBound.Top, PageFrame.ClientBound.Width, PageFrame.ClientBound.Height))
        g.FillRectangle(Brushes.Orange, New RectangleF(.ClientBound.Left - 5, .Current.Y - .HeightRow, 3, 3))
        g.Restore(path)

        .OutTextMultiRowf(g, My.Resources.InputRessource.ExemplaryArrangementToEnsureAccessForVibratingUnitsAndPlacementOfHDBZForProperImplementationPlanAnalogForAllRowsIncludingTheDirectColumnArea, "</ITA/{0}/>")
        .OutTextRow(False)
        .OutTextMultiRowf(g, My.Resources.InputRessource.ItHasToBeEnsuredThatHDBZCanBePlacedProperlyBetweenTheLongitudinalReinforcementLayersByMeansOfImplementationPlanningForExampleDetailedReinforcementDrawingsInRegardsToThePunchingShearAreaIncludingHDBZAndLocationOfTheReinforcementBarsAndEntireMesh, "</ITA/{0}/>")

        ' The blank row is added only when at least two rows are left, so the spacing is dropped
        ' near the page end.
        If .RowDistanceToPageEnd >= 2 Then
          .OutTextRow(False)
        End If
        .OutTextMultiRowf(g, My.Resources.InputRessource.HDBZIsProducedProjectRelatedNoStockItemPleaseContactTheDalnonoEngineeringSupportForDetailedInformationInAdvance, "</ITA/{0}/>", False)
      End With
    End If
  End Sub
End Class
