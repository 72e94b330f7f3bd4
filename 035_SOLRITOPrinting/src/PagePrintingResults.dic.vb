' Draws the results page of a printout: the header and input, then either the validation messages
' or the calculation results followed by drawings of the cut ("Section") and the plan. Draw sets
' _Pos from the specific printing, and every later step reads it. All text goes through the shared
' page frame, whose row cursor each step advances so the next step starts below it. Each drawing
' builds a fresh viewport option object per graphic and wires the three converter callbacks of
' this class into it. It then sets _CurrentLinearUnit and _slf before printing, because those
' callbacks read them. Long or short printing, and the kind of position, choose the layout.
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports ASFrame.Extensions
Imports UtilCSharp.Extensions
Imports SellaVia
Imports SellaVia.Measurement

Partial Friend Class PagePrintingResults
	Inherits APrintingSubject


#Region "Private Methods"

	''' <summary>
	''' _Pos must be taken before anything else, since every drawing method reads it. The input part
	''' is drawn on every call. When validation is enabled and has not succeeded, the messages
	''' replace both the results and the graphics.
	''' </summary>
	Friend Overrides Sub Draw(ByVal g As Graphics, ByVal Page As Integer)
		_Pos = _SpecificPrinting.Position


        DrawInput(g, Page)

        If _ValidationService.Enabled And Not _ValidationService.IsSuccess Then
            DrawValidation(g, Page)
        Else
            DrawCalculationResults(g, Page)
            DrawGraphics(g, Page)
        End If
    End Sub

    ''' <summary>
    ''' The header is always printed. The input section is printed when the Input option is set, and
    ''' in short printing it is printed regardless of that option.
    ''' </summary>
    Private Sub DrawInput(ByVal g As System.Drawing.Graphics, ByVal Page As Integer)
		_SpecificPrinting.PrintHeader(g, Page)
		If _PrintOptions.Input OrElse Not _PrintOptions.LongPrinting Then
			_SpecificPrinting.PrintInput(g, Page)

		End If
    End Sub

    Private Sub DrawLogo(g As Graphics, Page As Integer)
        With _SpecificPrinting.PageFrame

            Dim headerHeight = .Current.Y + .HeightRow

            Dim logoHeight As Single = 15
            Dim logoWidth As Single = logoHeight * My.Resources.Dalnono_Logo.Height / My.Resources.Dalnono_Logo.Width
            Dim paddingRight As Single = 5
            Dim LogoBound As New RectangleF(.ClientBound.Left + .ClientBound.Width - logoHeight - paddingRight, .ClientBound.Top, logoHeight, logoWidth)

            .DrawImage(g, My.Resources.Dalnono_Logo, LogoBound, False)
        End With

    End Sub

    ''' <summary>
    ''' Follows the same rule as the input: the Calculation results option, or short printing, turns
    ''' this on.
    ''' </summary>
    Private Sub DrawCalculationResults(ByVal g As Graphics, ByVal Page As Integer)
        If (_PrintOptions.CalculationResults OrElse Not _PrintOptions.LongPrinting) Then
            _SpecificPrinting.PrintCalculation(g, Page)

            ' creates a new page for the graphic in long printing, if the current page is already filled
            If _SpecificPrinting Is Nothing OrElse _SpecificPrinting.IsShowGraphic Then
                ' Only in long printing with the graphic option on. If the current page already
                ' holds more than 8 rows, a new page is started so the graphic begins at the top
                ' of a fresh page. At 8 rows or fewer the graphic follows on the same page.
                If (_PrintOptions.Graphic _
                        And _PrintOptions.LongPrinting _
                        And PageFrame.RowOfPage > 8) Then
                    Me.PageFrame.NewPage()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The unit that the viewport callbacks convert into and label with. It is refreshed from the
    ''' measurement controller before each graphic is printed.
    ''' </summary>
    Private _CurrentLinearUnit As MeasurementUnit(Of Linear)

    ''' <summary>
    ''' Viewport callback that converts a length from Linear.cm into _CurrentLinearUnit, so
    ''' _CurrentLinearUnit must be set before any graphic prints.
    ''' </summary>
    Private Function MeasurementConverter(ByVal value As Double) As Double
        Return Linear.Convert(value, Linear.cm, _CurrentLinearUnit)
    End Function
    ''' <summary>
    ''' Viewport callback that formats an already converted value with the format string held in
    ''' _slf.
    ''' </summary>
    Private Function FormatConverter(ByVal value As Double) As String
        Return value.ToString(_slf)
    End Function
    Private Function UnitSymbol() As String
        Return _CurrentLinearUnit.Symbol
    End Function

    ''' <summary>
    ''' Format string for _CurrentLinearUnit, taken from _locAppMeasureUnit in the same step that
    ''' sets the unit.
    ''' </summary>
    Private _slf As String = ""
    ''' <summary>
    ''' Chooses the graphic layout. Long printing uses the HDBS layout for HDBS positions, the HDBZ
    ''' layout for that arrangement art, and otherwise the standard long layout. Short printing
    ''' always uses the side-by-side short layout.
    ''' </summary>
    Private Sub DrawGraphics(ByVal g As Graphics, ByVal Page As Integer)
        If _PrintOptions.Graphic OrElse Not _PrintOptions.LongPrinting Then
            If _SpecificPrinting Is Nothing OrElse _SpecificPrinting.IsShowGraphic Then
                ' Any exception thrown while drawing the graphics is caught and discarded, so Draw
                ' returns normally even if a graphic fails.
                Try

                    If _PrintOptions.LongPrinting Then
                        ' DrawGraphicsLongHDBS casts _Pos to IPositionHDBS, and this check is what
                        ' makes that cast hold.
                        If _Pos.IsHDBS Then
                            DrawGraphicsLongHDBS(g, Page)
                        Else
                            If _Pos.Arrangement.Art = EnumDictionary.HDBArt.HDBZ Then
                                DrawGraphicsLongHDBZ(g, Page)
                            Else
                                DrawGraphicsLong(g, Page)
                            End If
                        End If
                    Else
                        DrawGraphicsShort(g, Page)
                    End If
                Catch ex As Exception

                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Short layout: the plan goes in the left half and the cut in the right half, both starting at
    ''' the current cursor height.
    ''' </summary>
    Private Sub DrawGraphicsShort(ByVal g As Graphics, ByVal Page As Integer)
        With Me.PageFrame
            ' Draws only while the page being rendered is the one holding the current row. On any
            ' other page pass nothing is drawn here.
            If .Page = .PageOfRow(.Row) Then
                Dim xGraphic As Single = .ClientBound.Left + 5
                Dim yGraphic As Single = .Current.Y

                Dim BetweenDistY = 5

                ' The space left from the cursor down to the bottom of the client area.
                Dim heightGraphic As Single = .ClientBound.Height - yGraphic + .ClientBound.Top
                ' Two equal halves, with 10 kept aside, of which 5 (BetweenDistY) separates the
                ' two graphics.
                Dim widthPartGraphic = (.ClientBound.Width - 10) / 2
                ' Caps each graphic's height at the remaining page height.
                Dim widthGraphic As Single = heightGraphic

                Dim convertOption As New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter
                ' The unit and its format are set here, before InitPrinting, because the callbacks
                ' wired in just above read them.
                _CurrentLinearUnit = _MeasurementController.LinearUnit
                _slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)

                If _Pos.IsHDBS Then
                    Dim pGeoPlan = New SOLRITO.Graphic2D.HDBS.GeoPlan(convertOption, ServiceContainer, False)
                    pGeoPlan.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                    pGeoPlan.Viewport.SetMargin(1, 1)
                    pGeoPlan.Viewport.Font = New Font("Arial", 7)

                    Call pGeoPlan.InitPrinting("")

                    ' Bounds is read only after InitPrinting and Reset have run.
                    pGeoPlan.Reset()
                    ' The height keeps the plan's aspect ratio within the half width, capped by
                    ' the remaining space. For example, a half width of 90 and bounds of 400 by
                    ' 200 give 45. With 100 remaining the result is 45, but with 30 remaining it
                    ' is 30.
                    heightGraphic = System.Math.Min(widthPartGraphic / pGeoPlan.Bounds.Width * pGeoPlan.Bounds.Height, widthGraphic)
                    pGeoPlan.Viewport.Size(xGraphic, yGraphic, widthPartGraphic, heightGraphic, False)
                    pGeoPlan.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                    ' After sizing, the viewport and then the graphic are reset before Print.
                    ' Every graphic in this file follows that same order.
                    pGeoPlan.Viewport.Reset()
                    pGeoPlan.Reset()
                    pGeoPlan.Print(g)
                    pGeoPlan.Dispose()
                    pGeoPlan = Nothing
                    ' In the HDBS branch the row cursor moves to 10 above the graphic's bottom.
                    ' The cut is still drawn at the saved yGraphic, level with the plan.
                    .SetRowAtCurrentY(.Current.Y + heightGraphic - 10)
                Else
                    Dim pGeoPlan = New SOLRITO.Graphic2D.GeoPlan(convertOption, ServiceContainer, False)
                    pGeoPlan.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                    pGeoPlan.Viewport.SetMargin(1, 1)
                    pGeoPlan.Viewport.Font = New Font("Arial", 7)

                    Call pGeoPlan.InitPrinting("")

                    pGeoPlan.Reset()
                    heightGraphic = System.Math.Min(widthPartGraphic / pGeoPlan.Bounds.Width * pGeoPlan.Bounds.Height, widthGraphic)
                    pGeoPlan.Viewport.Size(xGraphic, yGraphic, widthPartGraphic, heightGraphic, False)
                    pGeoPlan.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                    pGeoPlan.Viewport.Reset()
                    pGeoPlan.Reset()
                    pGeoPlan.Print(g)
                    pGeoPlan.Dispose()
                    pGeoPlan = Nothing
                End If

                ' A new option object is built for each graphic rather than reusing the plan's.
                convertOption = New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter

                If _Pos.IsHDBS Then
                    Dim pGeoCut = New SOLRITO.Graphic2D.HDBS.GeoCut(convertOption, ServiceContainer, False)
                    pGeoCut.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                    pGeoCut.Viewport.SetMargin(1, 1)
                    pGeoCut.Viewport.Font = New Font("Arial", 7)

                    Call pGeoCut.InitPrinting("")

                    pGeoCut.Reset()
                    heightGraphic = System.Math.Min(widthPartGraphic / pGeoCut.Bounds.Width * pGeoCut.Bounds.Height, widthGraphic)
                    ' The cut sits right of the plan, one half width plus the 5 gap further along.
                    pGeoCut.Viewport.Size(xGraphic + widthPartGraphic + BetweenDistY, yGraphic, widthPartGraphic, heightGraphic, False)
                    pGeoCut.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                    pGeoCut.Viewport.Reset()
                    pGeoCut.Reset()
                    pGeoCut.Print(g)
                    pGeoCut.Dispose()
                    pGeoCut = Nothing
                Else
                    Dim pGeoCut = New SOLRITO.Graphic2D.GeoCut(convertOption, ServiceContainer, False)
                    pGeoCut.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                    pGeoCut.Viewport.SetMargin(1, 1)
                    pGeoCut.Viewport.Font = New Font("Arial", 7)

                    Call pGeoCut.InitPrinting("")

                    pGeoCut.Reset()
                    heightGraphic = System.Math.Min(widthPartGraphic / pGeoCut.Bounds.Width * pGeoCut.Bounds.Height, widthGraphic)
                    pGeoCut.Viewport.Size(xGraphic + widthPartGraphic + BetweenDistY, yGraphic, widthPartGraphic, heightGraphic, False)
                    pGeoCut.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                    pGeoCut.Viewport.Reset()
                    pGeoCut.Reset()
                    pGeoCut.Print(g)
                    pGeoCut.Dispose()
                    pGeoCut = Nothing
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Standard long layout: a title, the cut at full width with its scale and unit label, a rule,
    ''' then the plan filling the rest of the page, with optional info text at the bottom.
    ''' </summary>
    Private Sub DrawGraphicsLong(ByVal g As Graphics, ByVal Page As Integer)
        With Me.PageFrame
            If .Page = .PageOfRow(.Row) Then
                ' At the top of a page (row 0 or 1) the header is repeated. Otherwise a blank row
                ' separates this block from the content above.
                If Me.PageFrame.RowOfPage < 2 Then
                    _SpecificPrinting.PrintHeader(g, Page)
                Else
                    .OutTextRow(False)
                End If
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.LayingDrawing}/>")
                .OutTextRow(False)
                .OutTextRow(False)
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Section}/>", False)

                Dim xGraphic As Single = .ClientBound.Left
                Dim yGraphic As Single = .Current.Y

                Dim heightGraphic As Single = .ClientBound.Height - yGraphic + .ClientBound.Top
                Dim widthGraphic As Single = .ClientBound.Width
                Dim scaleGraphic As Double = 1

                Dim convertOption As New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.Font = New Font("Arial", 7)
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax()
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter
                _CurrentLinearUnit = _MeasurementController.LinearUnit
                _slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)

                Dim pGeoCut = New SOLRITO.Graphic2D.GeoCut(convertOption, ServiceContainer, False)
                pGeoCut.Init(_Pos)
                pGeoCut.InitPrinting(String.Empty)
                pGeoCut.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                pGeoCut.Viewport.SetMargin(1, 1)
                pGeoCut.Viewport.Font = New Font("Arial", 7)
                ' The cut takes the full width, and its height follows the bounds' aspect ratio
                ' without being capped by the remaining page height. For example, a width of 180
                ' and bounds of 600 by 200 give 60.
                heightGraphic = widthGraphic / pGeoCut.Bounds.Width * pGeoCut.Bounds.Height
                pGeoCut.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoCut.Reset()
                ' The scale is 10 times the larger of the bounds-to-viewport ratios for height and
                ' width. For example, a bounds height of 300 in a height of 60 gives 50, and a
                ' width of 600 in 180 gives 33.3, so the result is 50 and "1:50" is printed.
                scaleGraphic = CDbl(10 * pGeoCut.Bounds.Height / heightGraphic)
                scaleGraphic = System.Math.Max(scaleGraphic, CDbl(10 * pGeoCut.Bounds.Width / widthGraphic))
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoCut.Viewport.Reset()
                pGeoCut.Reset()
                pGeoCut.Print(g)
                pGeoCut.Dispose()
                pGeoCut = Nothing

                ' Moves the cursor one row below the cut, then steps back one row so the unit
                ' symbol and the rule share the row directly under the drawing.
                .SetRowAtCurrentY(.Current.Y + heightGraphic + .HeightRow)
                .Row -= 1

                Dim txt As String = String.Format("[{0}]", _CurrentLinearUnit.Symbol)
                ' Right-aligns the unit symbol, such as "[cm]", by subtracting its measured width
                ' in the frame font from the right edge of the client area.
                .OutTextRow(g, PageFrame.ClientBound.Right - g.MeasureString(txt, PageFrame.Font).Width, .Row, txt)

                .LineRow(g)
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Plan}/>", False)

                convertOption = New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter

                yGraphic = .Current.Y
                widthGraphic = .ClientBound.Width
                ' The plan gets the full width and everything down to the bottom of the client
                ' area.
                heightGraphic = .ClientBound.Bottom - yGraphic

                If _SpecificPrinting.GraphicInfoTextRowCount > 0 Then
                    ' Reserves rows for the info text and rounds the rest down to whole rows. For
                    ' example, 100 remaining with a row height of 4 and 3 info rows gives (100 −
                    ' 12) / 4 = 22 rows, which is 88.
                    heightGraphic = Int((heightGraphic - _SpecificPrinting.GraphicInfoTextRowCount * .HeightRow) / .HeightRow) * .HeightRow
                End If

                Dim pGeoPlan = New SOLRITO.Graphic2D.GeoPlan(convertOption, ServiceContainer, False)
                pGeoPlan.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                pGeoPlan.Viewport.SetMargin(1, 1)
                pGeoPlan.Viewport.Font = New Font("Arial", 7)

                Call pGeoPlan.InitPrinting("")

                pGeoPlan.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoPlan.Reset()
                ' The height ratio is rounded to one decimal and the width ratio to a whole
                ' number. CInt then rounds the larger one to a whole number for the label.
                scaleGraphic = System.Math.Round(10 * pGeoPlan.Bounds.Height / heightGraphic, 1)
                scaleGraphic = System.Math.Max(scaleGraphic, System.Math.Round(10 * pGeoPlan.Bounds.Width / widthGraphic))
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoPlan.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                pGeoPlan.Viewport.Reset()
                pGeoPlan.Reset()
                pGeoPlan.Print(g)
                pGeoPlan.Dispose()
                pGeoPlan = Nothing

                If _SpecificPrinting.GraphicInfoTextRowCount > 0 Then
                    ' Jumps the cursor so the info text's rows end at the page end. The frame font
                    ' is swapped for size 8 of the same face only while that text prints, and it
                    ' is restored before the temporary font is disposed.
                    .Row += (.RowDistanceToPageEnd() - _SpecificPrinting.GraphicInfoTextRowCount + 1)
                    Using f = New Font(.Font.Name, 8)

                        Dim oldF = .Font
                        .Font = f
                        _SpecificPrinting.PrintGraphicInfoText(g, Page)
                        .Font = oldF
                    End Using
                Else
                    ' Without info text, the cursor is left 10 above the plan's bottom.
                    .SetRowAtCurrentY(.Current.Y + heightGraphic - 10)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' HDBS long layout: the cut and then the plan share the space that remains after four rows are
    ''' reserved, split in proportion to their bounds' heights. The plan is scaled to the cut's
    ''' scale when it would otherwise need a larger one.
    ''' </summary>
    Private Sub DrawGraphicsLongHDBS(ByVal g As Graphics, ByVal Page As Integer)
        With Me.PageFrame
            If .Page = .PageOfRow(.Row) Then

                If Me.PageFrame.RowOfPage < 2 Then
                    _SpecificPrinting.PrintHeader(g, Page)
                Else
                    .OutTextRow(False) ' new line
                End If
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.LayingDrawing}/>")
                .OutTextRow(False) ' new Line
                .OutTextRow(False) ' new line

                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Section}/>", False)
                ' Saves the graphics state and clips to the printer's margin bounds. The restore
                ' at the end undoes both.
                Dim grPageState = g.Save()
                g.SetClip(Me.PageFrame.Printer.MarginBounds)
                Dim xGraphic As Single = .ClientBound.Left
                Dim yGraphic As Single = .Current.Y

                Dim heightGraphic As Single = .ClientBound.Height - yGraphic + .ClientBound.Top
                Dim widthGraphic As Single = .ClientBound.Width - 10
                Dim scaleGraphic As Double = 1

                Dim convertOption As New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.Font = New Font("Arial", 7)
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter
                _CurrentLinearUnit = _MeasurementController.LinearUnit
                _slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)

                ' Both graphics are created and initialised before either is sized, because the
                ' height split below needs both of their bounds.
                Dim pGeoCut = New SOLRITO.Graphic2D.HDBS.GeoCut(convertOption, ServiceContainer, False)
                pGeoCut.Init(CType(_Pos, Contracts.HDBS.IPositionHDBS))

                pGeoCut.InitPrinting(String.Empty)
                pGeoCut.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                ' These HDBS graphics use zero viewport margins, where the other layouts use 1.
                pGeoCut.Viewport.SetMargin(0, 0)
                pGeoCut.Viewport.Font = New Font("Arial", 7)
                pGeoCut.Reset()


                convertOption = New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter


                Dim pGeoPlan = New SOLRITO.Graphic2D.HDBS.GeoPlan(convertOption, ServiceContainer, False)
                pGeoPlan.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                pGeoPlan.Viewport.SetMargin(0, 0)
                pGeoPlan.Viewport.Font = New Font("Arial", 7)

                Call pGeoPlan.InitPrinting("")

                pGeoPlan.Reset()

                ' Four rows are taken off for the labels and the rule between the graphics. The
                ' rest is split by bounds height. For example, 160 available with a cut height of
                ' 100 and a plan height of 300 gives 40 for the cut and 120 for the plan.
                Dim aviableHight As Double = heightGraphic - 4 * Me.PageFrame.HeightRow
                Dim aviableHightPart1 = aviableHight * pGeoCut.Bounds.Height / (pGeoCut.Bounds.Height + pGeoPlan.Bounds.Height)
                Dim aviableHightPart2 = aviableHight * pGeoPlan.Bounds.Height / (pGeoCut.Bounds.Height + pGeoPlan.Bounds.Height)
                ' The cut keeps its aspect ratio at the narrowed width but never exceeds its
                ' share.
                heightGraphic = CSng(System.Math.Min(widthGraphic / pGeoCut.Bounds.Width * pGeoCut.Bounds.Height, aviableHightPart1))

                pGeoCut.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoCut.Reset()
                ' Same scale rule as the other layouts: the larger of the height and width ratios,
                ' rounded.
                scaleGraphic = System.Math.Round(10 * pGeoCut.Bounds.Height / heightGraphic, 1)
                scaleGraphic = System.Math.Max(scaleGraphic, System.Math.Round(10 * pGeoCut.Bounds.Width / widthGraphic))
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoCut.Viewport.Reset()
                pGeoCut.Reset()
                pGeoCut.Print(g)
                pGeoCut.Dispose()
                pGeoCut = Nothing

                ' Moves one row below the cut and steps back one, so the unit symbol and the rule
                ' sit right under it.
                .SetRowAtCurrentY(.Current.Y + heightGraphic + .HeightRow)
                .Row -= 1

                Dim txt = String.Format("[{0}]", _CurrentLinearUnit.Symbol)

                .OutTextRow(g, PageFrame.ClientBound.Right - g.MeasureString(txt, PageFrame.Font).Width, .Row, txt)
                .LineRow(g)

                'Printing Plan
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Plan}/>", False)

                yGraphic = .Current.Y
                widthGraphic = .ClientBound.Width - 10
                heightGraphic = .ClientBound.Bottom - yGraphic

                ' The remaining space computed just above is replaced by the plan's aspect height,
                ' capped at its proportional share.
                heightGraphic = CSng(System.Math.Min(widthGraphic / pGeoPlan.Bounds.Width * pGeoPlan.Bounds.Height, aviableHightPart2))

                pGeoPlan.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoPlan.Reset()

                Dim scaleEvaluation1 = scaleGraphic

                Dim scaleEvaluated = 1.0
                ' The plan's scale is not rounded here. If it comes out larger than the cut's, the
                ' plan keeps the cut's scale, and the factor between the two goes to Print. For
                ' example, a cut at 50 and a plan at 75 give a factor of 1.5. If the plan's scale
                ' is not larger, the factor stays 1 and the plan's own value is printed.
                scaleGraphic = 10 * pGeoPlan.Bounds.Height / heightGraphic
                scaleGraphic = System.Math.Max(scaleGraphic, 10 * pGeoPlan.Bounds.Width / widthGraphic)
                If scaleEvaluation1 < scaleGraphic Then
                    scaleEvaluated = scaleGraphic / scaleEvaluation1
                    scaleGraphic = scaleEvaluation1
                End If
                ' The plan label shows the scale the plan is printed at.
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoPlan.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                pGeoPlan.Viewport.Reset()
                pGeoPlan.Reset()
                ' The extra factor is passed to Print, so the plan is drawn at the adjusted scale.
                pGeoPlan.Print(g, scaleEvaluated)
                pGeoPlan.Dispose()
                pGeoPlan = Nothing


                ' The cursor ends 15 above the plan's bottom, and the clip and state saved earlier
                ' are restored.
                .SetRowAtCurrentY(.Current.Y + heightGraphic - 15)
                g.Restore(grPageState)
            End If
        End With
    End Sub


    ''' <summary>
    ''' HDBZ long layout: the cut takes the left two thirds, a clipped detail of the plan takes the
    ''' right third beside it, and the whole plan then fills the rest of the page below.
    ''' </summary>
    Private Sub DrawGraphicsLongHDBZ(ByVal g As Graphics, ByVal Page As Integer)
        With Me.PageFrame
            ' Unlike the other long layouts, no header or leading blank row is printed first.
            If .Page = .PageOfRow(.Row) Then

                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.LayingDrawing}/>")
                .OutTextRow(False) ' new Line
                .OutTextRow(False) ' new line

                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Section}/>", False)

                Dim xGraphic As Single = .ClientBound.Left
                Dim yGraphic As Single = .Current.Y

                Dim heightGraphic As Single = .ClientBound.Height - yGraphic + .ClientBound.Top
                ' The cut is limited to two thirds of the width so the detail fits on its right.
                Dim widthGraphic As Single = .ClientBound.Width / 3 * 2
                Dim scaleGraphic As Double = 1

                Dim convertOption As New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.Font = New Font("Arial", 7)
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter
                _CurrentLinearUnit = _MeasurementController.LinearUnit
                _slf = _locAppMeasureUnit.Format(_CurrentLinearUnit)

                Dim pGeoCut = New SOLRITO.Graphic2D.GeoCut(convertOption, ServiceContainer, False)
                pGeoCut.Init(_Pos)
                pGeoCut.InitPrinting(String.Empty)
                pGeoCut.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                pGeoCut.Viewport.SetMargin(1, 1)
                pGeoCut.Viewport.Font = New Font("Arial", 7)
                ' Aspect height at two-thirds width. For example, a width of 120 and bounds of 600
                ' by 200 give 40. The detail later reuses this height.
                heightGraphic = widthGraphic / pGeoCut.Bounds.Width * pGeoCut.Bounds.Height
                pGeoCut.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoCut.Reset()
                scaleGraphic = CDbl(10 * pGeoCut.Bounds.Height / heightGraphic)
                scaleGraphic = System.Math.Max(scaleGraphic, CDbl(10 * pGeoCut.Bounds.Width / widthGraphic))
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoCut.Viewport.Reset()
                pGeoCut.Reset()
                pGeoCut.Print(g)
                pGeoCut.Dispose()
                pGeoCut = Nothing

                convertOption = New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter

                Dim pGeoPlan As SOLRITO.Graphic2D.GeoPlan

                yGraphic = .Current.Y
                ' The detail occupies the rightmost third, at the same top and height as the cut.
                widthGraphic = .ClientBound.Width / 3
                pGeoPlan = New SOLRITO.Graphic2D.GeoPlan(convertOption, ServiceContainer, False)
                pGeoPlan.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax
                pGeoPlan.Viewport.SetMargin(1, 1)
                pGeoPlan.Viewport.Font = New Font("Arial", 7)

                ' Initialises the plan for "Detail", adds a view spanning
                ' DimensionLineDetailBounds from corner to corner, and selects view index 1 before
                ' sizing.
                Call pGeoPlan.InitPrinting("Detail")
                pGeoPlan.Viewport.AddView(New ViewGraphic.MyPointF(pGeoPlan.DimensionLineDetailBounds.X,
                                                                   pGeoPlan.DimensionLineDetailBounds.Y),
                                          New ViewGraphic.MyPointF(pGeoPlan.DimensionLineDetailBounds.Right,
                                                                   pGeoPlan.DimensionLineDetailBounds.Bottom))

                pGeoPlan.Viewport.SetView(1)
                pGeoPlan.Viewport.Size(PageFrame.ClientBound.Right - widthGraphic, yGraphic, widthGraphic, heightGraphic,
                                       False)
                pGeoPlan.Reset()
                scaleGraphic = System.Math.Round(10 * pGeoPlan.Bounds.Height / heightGraphic, 1)
                scaleGraphic = System.Math.Max(scaleGraphic, System.Math.Round(10 * pGeoPlan.Bounds.Width / widthGraphic))

                pGeoPlan.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite
                Dim detailView As String = "Detail"
                ' Steps back one row so the "Detail" label is printed on the row just written,
                ' starting at the detail's left edge.
                .Row -= 1
                .OutTextRowf(g, PageFrame.ClientBound.Right - widthGraphic, .Row, $"</UNL/{detailView}/>")

                pGeoPlan.Viewport.Reset()
                pGeoPlan.Reset()

                ' Clips to the detail rectangle, extended by 5 above and below, so the plan cannot
                ' spill into the cut. The saved state is restored right after Print.
                Dim grPageState = g.Save()
                Dim spaceDrawing As Single = 5
                g.Clip =
                    New Region(
                        New Rectangle(CInt((PageFrame.ClientBound.Right - widthGraphic)), CInt(yGraphic - spaceDrawing),
                            CInt(widthGraphic), CInt(heightGraphic + 2 * spaceDrawing)))

                pGeoPlan.Print(g)
                g.Restore(grPageState)
                pGeoPlan.Dispose()
                pGeoPlan = Nothing

                ' Moves one row below the cut. Unlike the other layouts, the unit symbol is
                ' printed on that row without stepping back.
                .SetRowAtCurrentY(.Current.Y + heightGraphic + .HeightRow)
                Dim txt As String = String.Format("[{0}]", _CurrentLinearUnit.Symbol)
                .OutTextRow(g, PageFrame.ClientBound.Right - g.MeasureString(txt, PageFrame.Font).Width, .Row, txt)

                .LineRow(g)

                'Printing Plan
                .OutTextRowf(g, $"</UNL/{My.Resources.DrawingRessource.Plan}/>", False)

                convertOption = New ViewGraphic.vp_Viewport
                convertOption.PrinterMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.SecondaryLMeasure = ViewGraphic.vp_Viewport.eLongMeasure.e_CM
                convertOption.TextPortrayal = ViewGraphic.vp_Viewport.eTextPortrayal.TextAndNumber
                convertOption.ColorBlackWhite = _PrintOptions.ColorBlackWhite()
                convertOption.OptimizedForFax = _PrintOptions.OptimizedForFax()
                convertOption.MeasurementConverter = AddressOf MeasurementConverter
                convertOption.UnitSymbol = AddressOf UnitSymbol
                convertOption.FormatConverter = AddressOf FormatConverter

                yGraphic = .Current.Y
                widthGraphic = .ClientBound.Width
                heightGraphic = .ClientBound.Bottom - yGraphic

                ' Same reservation as the standard layout: the info text rows are subtracted and
                ' the rest is rounded down to whole rows.
                If _SpecificPrinting.GraphicInfoTextRowCount > 0 Then
                    heightGraphic = Int((heightGraphic - _SpecificPrinting.GraphicInfoTextRowCount * .HeightRow) / .HeightRow) *
                                    .HeightRow
                End If

                Dim pGeoPlanAll = New SOLRITO.Graphic2D.GeoPlan(convertOption, ServiceContainer, False)
                pGeoPlanAll.Viewport.OptimizedForFax = _PrintOptions.OptimizedForFax()
                pGeoPlanAll.Viewport.SetMargin(1, 1)
                pGeoPlanAll.Viewport.Font = New Font("Arial", 7)

                Call pGeoPlanAll.InitPrinting("")

                pGeoPlanAll.Viewport.Size(xGraphic, yGraphic, widthGraphic, heightGraphic, False)
                pGeoPlanAll.Reset()
                ' The scale follows the usual rule: the height ratio rounded to one decimal, the
                ' width ratio rounded to a whole number, and the larger one shown.
                scaleGraphic = System.Math.Round(10 * pGeoPlanAll.Bounds.Height / heightGraphic, 1)
                scaleGraphic = System.Math.Max(scaleGraphic, System.Math.Round(10 * pGeoPlanAll.Bounds.Width / widthGraphic))
                .OutTextRowf(g, $"</TAB/25/>{My.Resources.DrawingRessource.Scale} 1:{CInt(scaleGraphic).ToString("")}")

                pGeoPlanAll.Viewport.ColorBlackWhite = _PrintOptions.ColorBlackWhite()
                pGeoPlanAll.Viewport.Reset()
                pGeoPlanAll.Reset()
                pGeoPlanAll.Print(g)
                pGeoPlanAll.Dispose()
                pGeoPlanAll = Nothing

                ' Places the info text at the page end in a size 8 font, as in the standard
                ' layout. Without it, the cursor stops 10 above the plan's bottom.
                If _SpecificPrinting.GraphicInfoTextRowCount > 0 Then
                    .Row += (.RowDistanceToPageEnd() - _SpecificPrinting.GraphicInfoTextRowCount + 1)
                    Using f = New Font(.Font.Name, 8)

                        Dim oldF = .Font
                        .Font = f
                        _SpecificPrinting.PrintGraphicInfoText(g, Page)
                        .Font = oldF
                    End Using
                Else
                    .SetRowAtCurrentY(.Current.Y + heightGraphic - 10)
                End If
            End If
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Replaces every token that has a variable name entry with that entry's text. Tokens are split
    ''' on spaces, brackets and commas. A trailing dot is stripped only for splitting and stays in
    ''' the result. Only whole tokens delimited like the split are swapped, not parts of longer words.
    ''' </summary>
    Private Function parseString(ByVal str As String, ByVal varNameService As IVarNameService) As String
        ' sTmp keeps the original text, including any trailing dot, and receives every
        ' replacement.
        Dim sTmp As String = str
        ' Only one final dot is removed, and only for splitting. Without this, "L." would never
        ' match an entry named "L".
        If str.EndsWith(".") Then
            str = str.Remove(str.LastIndexOf("."c))
        End If

        ' Consecutive delimiters yield empty tokens, which are skipped. Tokens are looked up in
        ' order, and a repeated token just repeats a replacement that has already happened.
        Dim vals = str.Split(New Char() {" "c, "("c, ")"c, ","c})
        For i As Integer = 0 To vals.Length - 1
            If (Not String.IsNullOrEmpty(vals(i))) Then
                ' A lookup that returns Nothing leaves the token as it is.
                Dim wrapper = varNameService.Items(vals(i))
                If (wrapper IsNot Nothing) Then
                    Dim replacement As String = wrapper.ToString()
                    ' The lookarounds demand a delimiter or the start of the text before the
                    ' token, and a delimiter, an optional final dot or the end after it. For
                    ' example, "Length (L)." with L mapped to x becomes "Length (x).". The lambda
                    ' inserts the replacement literally, so a "$" in it is not read as a group
                    ' reference. Because each pass runs on the updated text, a later token can
                    ' also match text inserted earlier.
                    sTmp = System.Text.RegularExpressions.Regex.Replace(sTmp, "(?<=^|[ (),])" & System.Text.RegularExpressions.Regex.Escape(vals(i)) & "(?=[ (),]|\.?$)", Function(m) replacement)
                End If

            End If
        Next

        Return sTmp
    End Function

    ''' <summary>
    ''' Writes a blank row, then one wrapped entry per validation message: the display text for its
    ''' property, followed by the message with variable names replaced.
    ''' </summary>
    Private Sub DrawValidation(ByVal g As Graphics, ByVal Page As Integer)
        With Me.PageFrame
            .OutTextRow(False)
            For Each msg As IValidationMessage In _ValidationService.Messages
                .OutTextMultiRowf(g, String.Format("{0} {1}", _VarNameService.Items(msg.PropertyName), Me.parseString(msg.Text, _VarNameService)))
            Next
        End With
    End Sub
End Class
