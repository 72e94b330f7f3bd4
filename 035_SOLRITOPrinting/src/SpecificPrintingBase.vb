' Lays out the printed input and calculation report for one position on a PageFrame, building each
' row as a string with inline tokens such as </TAB/n/>, </BOT/x/> and </BOLD/x/>. A caller first
' sets ServiceContainer, which caches the measure-unit, variable-name, design-code, options and
' view services, and then sets Position, PageFrame and Printingoptions; every print method reads
' these through shared fields and writes through the PageFrame's row cursor. PrintHeader and
' PrintInput are the entry points implemented here. PrintInput walks a fixed order of overridable
' sections: remark, case, loads, slab, column, cover, material, reinforcement, openings. The
' short-named helpers wrap a format provider, so sections compose markup strings, and the
' PrintLine overloads place those strings at three shared tab columns.
Imports System.Drawing
Imports System.Linq.Enumerable
Imports System.Windows.Forms
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports ASFrame.Formula
Imports SellaVia
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.Calculation
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports Pririra.Contracts
Imports SOLRITO.Printing.My.Resources

''' <summary>
''' Abstract base for the ISpecificPrinting implementations. PrintCalculation, PrintPunchingArea,
''' PrintErrors and PrintGraphicInfoText have empty bodies here and are left for subclasses, and
''' every input section is Overridable so a subclass can replace a single part of the report.
''' </summary>
Public MustInherit Class SpecificPrintingBase
    Implements ISpecificPrinting

    ''' <summary>
    ''' Horizontal tab positions of the three-column row layout used by the PrintLine overloads. The
    ''' description starts at the left edge, the variable symbol goes at tabDescription (80), the
    ''' "=" at tabVarname (105) and the value with its unit at ar (110). PrintOpenings,
    ''' PrintElements and PrintCaseDescription's neighbours also derive positions from
    ''' tabDescription, so changing it moves those layouts too.
    ''' </summary>
    Protected tabDescription As Double = 80
    Protected tabVarname As Double = 105
    Protected ar As Double = 110
    ''' <summary>
    ''' The output surface shared by all methods. Its Row, Current and ClientBound act as a cursor
    ''' that each section advances, so sections must run in order on the same PageFrame.
    ''' </summary>
    Protected _PageFrame As PageFrame

    ''' <summary>
    ''' Left offset in PageFrame units. PrintOpeningsTable uses it for the table's left edge and the
    ''' dui/dua line, and PrintElementMargin places its "=" at TabStop - 20.
    ''' </summary>
    Protected _TabStop As Integer
    Private _PrintingOptions As SOLRITO.Contracts.IPrintOption
    ''' <summary>
    ''' Created once per instance. Every markup helper (B, U, F, I, D, T, S, R, V) delegates to it.
    ''' </summary>
    Private m_formatProvider As New PageFrameFormatProvider
    ''' <summary>
    ''' Both services are filled only by the ServiceContainer setter and stay Nothing until then.
    ''' Almost every section reads units, formats or variable names through them, so
    ''' ServiceContainer must be set before any printing.
    ''' </summary>
    Protected locAppMeasureUnit As AppMeasureUnit
    Protected locVarNameService As IVarNameService
    ''' <summary>
    ''' The position being printed. All input values come from here, and it is assigned only through
    ''' the Position property's cast.
    ''' </summary>
    Protected Pos As HDBPosition = Nothing
    ''' <summary>
    ''' Filled by PrintHeader from DesignCodeService.Code. Until PrintHeader has run it is Nothing.
    ''' </summary>
    Protected DesignCode As DesignCode = Nothing

#Region "Properties"
    Public Property PageFrame As PageFrame Implements ISpecificPrinting.PageFrame
        <DebuggerStepThrough()>
        Get
            Return _PageFrame
        End Get
        Set(value As PageFrame)
            _PageFrame = value
        End Set
    End Property

    Public Property Position As IBasePosition Implements ISpecificPrinting.Position
        Get
            Return Pos
        End Get
        Set(value As IBasePosition)
            ' DirectCast accepts only an HDBPosition. Any other IBasePosition throws
            ' InvalidCastException, while Nothing is stored as Nothing.
            Pos = DirectCast(value, HDBPosition)
        End Set
    End Property

    Public Property TabStop As Integer Implements ISpecificPrinting.TabStop
        <DebuggerStepThrough>
        Get
            Return _TabStop
        End Get
        Set(value As Integer)
            _TabStop = value
        End Set
    End Property

    Private m_serviceContainer As IApplicationService
    Public Property ServiceContainer As IApplicationService Implements ISpecificPrinting.ServiceContainer
        <DebuggerStepThrough>
        Get
            Return m_serviceContainer
        End Get
        Set(value As IApplicationService)
            ' The container is stored first. The cached services below are refreshed only when a
            ' non-Nothing container arrives, so assigning Nothing keeps the services cached from
            ' the previous container.
            m_serviceContainer = value
            If value IsNot Nothing Then
                locAppMeasureUnit = value.GetService(Of AppMeasureUnit)
                locVarNameService = value.GetService(Of IVarNameService)

                ' ViewController, DesignCodeService and OptionsService have private setters, so
                ' this is the only place they receive values.
                ViewController = value.GetService(Of IViewController)
                DesignCodeService = value.GetService(Of SOLRITO.Contracts.IDesignCodeService)
                OptionsService = value.GetService(Of IOptionsService)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True. Subclasses that print no graphic override it.
    ''' </summary>
    Public Overridable ReadOnly Property IsShowGraphic As Boolean Implements ISpecificPrinting.IsShowGraphic
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Read by PrintOpeningsTable for OptimizedForFax and ColorBlackWhite. It must be set before
    ''' that method runs.
    ''' </summary>
    Public Property Printingoptions As IPrintOption
        <DebuggerStepThrough()>
        Get
            Return _PrintingOptions
        End Get
        Set(value As IPrintOption)
            _PrintingOptions = value
        End Set
    End Property

    Private m_viewController As IViewController
    Public Property ViewController As IViewController
        <DebuggerStepThrough()>
        Get
            Return m_viewController
        End Get
        Private Set(value As IViewController)
            m_viewController = value
        End Set
    End Property

    Private m_designCodeService As SOLRITO.Contracts.IDesignCodeService
    Public Property DesignCodeService As SOLRITO.Contracts.IDesignCodeService
        <DebuggerStepThrough()>
        Get
            Return m_designCodeService
        End Get
        Private Set(value As SOLRITO.Contracts.IDesignCodeService)
            m_designCodeService = value
        End Set
    End Property

    Private m_optionsService As IOptionsService
    Public Property OptionsService As IOptionsService
        <DebuggerStepThrough()>
        Get
            Return m_optionsService
        End Get
        Private Set(value As IOptionsService)
            m_optionsService = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to zero rows. Subclasses that print text in the graphic through
    ''' PrintGraphicInfoText report their row count here.
    ''' </summary>
    Public Overridable ReadOnly Property GraphicInfoTextRowCount As Integer Implements ISpecificPrinting.GraphicInfoTextRowCount
        Get
            Return 0
        End Get
    End Property

#End Region


#Region "Single Strings"
    ''' <summary>
    ''' Reads Pos.Arrangement, so Position must be set before any of these wording properties is
    ''' used.
    ''' </summary>
    Protected ReadOnly Property ConcreteCoverSSHUp As String
        Get
            ' Arrangement SST uses its own wording. Every other arrangement gets the Dalnono
            ' wording, as in the two properties below.
            If Pos.Arrangement.Art = HDBArt.SST Then
                Return InputRessource.ConcreteCoverSSHUp
            Else
                Return InputRessource.DalnonoSteelshearheadUpperConcreteCover
            End If
        End Get
    End Property

    Protected ReadOnly Property ConcreteCoverSSHLow As String
        Get
            If Pos.Arrangement.Art = HDBArt.SST Then
                Return InputRessource.ConcreteCoverSSHLow
            Else
                Return InputRessource.DalnonoSteelshearheadLowerConcreteCover
            End If
        End Get
    End Property

    Protected ReadOnly Property SteelshearheadType As String
        Get
            If Pos.Arrangement.Art = HDBArt.SST Then
                Return InputRessource.SSH
            Else
                Return InputRessource.DalnonoSteelshearheadType
            End If
        End Get
    End Property
#End Region

    'OverrideTypes
#Region "To be overridden"
    ''' <summary>
    ''' Empty by default. Each concrete printing class supplies its own calculation output.
    ''' </summary>
    Public Overridable Sub PrintCalculation(g As Graphics, Page As Integer) Implements ISpecificPrinting.PrintCalculation
    End Sub

    Public Overridable Sub PrintHeader(g As Graphics, Page As Integer) Implements ISpecificPrinting.PrintHeader
        ' Requires ServiceContainer to have supplied an IDesignCodeService whose Code is a
        ' DesignCode; any other type makes the cast throw. The result is kept in the DesignCode
        ' field.
        DesignCode = DirectCast(DesignCodeService.Code, DesignCode)
        ' Reads the description text of the entry assembly's first AssemblyDescriptionAttribute.
        ' The (0) index throws if the entry assembly carries no such attribute.
        Dim version As String = DirectCast(System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)(0), System.Reflection.AssemblyDescriptionAttribute).Description

        With _PageFrame
            Dim approval As String = DesignCode.Approval
            ' With an empty approval the title ends with the calculation-base wording plus
            ' DesignCode.ToString(). A non-empty approval "X" is appended as ", X". A Nothing
            ' approval is not equal to String.Empty under String.Equals, so it takes the second
            ' branch.
            If String.Equals(approval, String.Empty) Then
                approval = $"{HeaderRessource.AccordingToCalculationBase} {DesignCode.ToString()}"
            Else
                approval = $", {approval}"
            End If
            ' The title may wrap over several rows. The program line that follows is a single row,
            ' and the blank OutTextRow calls separate the header blocks.
            .OutTextMultiRowf(g, $"{HeaderRessource.DalnonoLanladex} - {HeaderRessource.PunchingShearReinforcement} {approval}")
            .OutTextRowf(g, $"{HeaderRessource.DalnonoLanladex} {HeaderRessource.CalculationProgramm} HDB, {HeaderRessource.Version} {version}")
            .OutTextRow()
            .OutTextMultiRowf(g, HeaderRessource.TheDesignIncludingTheStaticValuesDoesOnlyApply, "</BOLD/{0}/>")
            .OutTextRow()
        End With
    End Sub
#End Region


#Region "protected Methods"

#Region "AuxilaryMemberFunctions"
    ''' <summary>
    ''' Each one-letter helper in this region passes its argument to the matching format-provider
    ''' method (Bold, Underline, Italic, Down, Top, Tab, Symbol, Root, Var) and returns the
    ''' resulting markup string. That lets callers splice the output into larger row strings.
    ''' </summary>
    Protected Function B(value As String) As String
        Return m_formatProvider.Bold(value)
    End Function

    Protected Function U(value As String) As String
        Return m_formatProvider.Underline(value)
    End Function

    ''' <summary>
    ''' Without a format argument, numbers are written with two decimals through the provider. Any
    ''' other format string is passed on unchanged.
    ''' </summary>
    Protected Function F(value As Double, Optional format As String = "0.00") As String
        Return m_formatProvider.Format(value, format)
    End Function

    ''' <summary>
    ''' With withUnit True the method calls itself with withUnit False to get the number, then
    ''' appends a space and the unit symbol. For example, 12.5 in a unit whose configured format is
    ''' "0.0" gives "12.5" followed by " " and the symbol.
    ''' </summary>
    Protected Function F(value As Double, unit As MeasurementUnit, Optional withUnit As Boolean = False) As String
        If withUnit Then
            Return F(value, unit) & " " & unit.Symbol
        Else
            ' The number format comes from the application measure-unit settings for this unit, so
            ' every value in a given unit prints with the same precision.
            Return (value.ToString(locAppMeasureUnit.Format(unit)))
        End If
    End Function

    ''' <summary>
    ''' Reads the measurement converted into the requested unit, then formats it through the
    ''' unit-based overload above.
    ''' </summary>
    Protected Function F(Of T As MeasurementBase)(value As IMeasurementProperty(Of T), unit As MeasurementUnit(Of T), Optional withUnit As Boolean = False) As String
        Return F(value.Value(unit), unit, withUnit)
    End Function

    Protected Function I(value As String) As String
        Return m_formatProvider.Italic(value)
    End Function

    Protected Function D(value As String) As String
        Return m_formatProvider.Down(value)
    End Function

    Protected Function T(value As String) As String
        Return m_formatProvider.Top(value)
    End Function

    ''' <summary>
    ''' T(tab) emits a bare tab stop. T(value, tab) places value at that tab position. PrintLine and
    ''' PrintBoundProof use these to build column layouts.
    ''' </summary>
    Protected Function T(tab As Double) As String
        Return m_formatProvider.Tab(tab)
    End Function

    Protected Function T(value As String, tab As Double) As String
        Return m_formatProvider.Tab(value, tab)
    End Function

    Protected Function S(value As String) As String
        Return m_formatProvider.Symbol(value)
    End Function

    Protected Function R(value As String, e As Integer) As String
        Return m_formatProvider.Root(value, e)
    End Function

    ''' <summary>
    ''' Resolves a key such as "Column.a" through the variable-name service and prints its Name with
    ''' its Index. The report's symbols therefore come from the service, not from literals here.
    ''' </summary>
    Protected Function V(value As String) As String
        Return V(locVarNameService.Items(value))
    End Function

    Protected Function V(value As IVarNameWrapper) As String
        Return V(value.Name, value.Index)
    End Function

    Protected Function V(n As String, i As String) As String
        Return m_formatProvider.Var(n, i)
    End Function

    ''' <summary>
    ''' Walks a formula tree recursively. A VarnameOperand prints as a variable, and an Operation
    ''' prints "left op right", wrapped in parentheses when HasEnclosingMarks is set. For example,
    ''' an enclosed a + b nested in a product with c prints "(a + b) * c".
    ''' </summary>
    Protected Function V(operand As IOperand) As String
        If TypeOf operand Is VarnameOperand Then
            Dim operation = DirectCast(operand, VarnameOperand)
            Return m_formatProvider.Var(operation.Name, operation.Index)
        ElseIf TypeOf operand Is Operation Then
            Dim oPoperation = DirectCast(operand, Operation)

            If oPoperation.HasEnclosingMarks Then
                Return $"({V(oPoperation.Operand1)} {oPoperation.Operator} {V(oPoperation.Operand2)})"
            Else
                Return $"{V(oPoperation.Operand1)} {oPoperation.Operator} {V(oPoperation.Operand2)}"
            End If
        Else
            ' Any operand that is neither a VarnameOperand nor an Operation ends the recursion
            ' with an ArgumentException naming the operand parameter.
            Throw New ArgumentException("Parameter type unknown", NameOf(operand))
        End If
    End Function

    ''' <summary>
    ''' An empty format falls back to the unit's configured format. The format argument only affects
    ''' the output when symbolVisible is True; the symbol-less branch always uses the unit's
    ''' configured format.
    ''' </summary>
    Protected Function V(value As Double, unit As MeasurementUnit, Optional symbolVisible As Boolean = True, Optional format As String = "") As String
        If format.Length = 0 Then format = locAppMeasureUnit.Format(unit)
        If symbolVisible Then
            Return $"{F(value, format)} {unit.Symbol}"
        Else
            Return F(value, locAppMeasureUnit.Format(unit))
        End If
    End Function

    ''' <summary>
    ''' Returns a string depending of the type of the perimeter's coordinate system of an calculated perimeter
    ''' </summary>
    Protected Function GetFormatCalculatedAsPerimeterTypeString(perimeterType As PerimeterType) As String
        ' Four perimeter types map to a text. The two edge variants add which column side
        ' (Column.a or Column.b) the edge runs parallel to. Every other type returns an empty
        ' string.
        Select Case perimeterType
            Case EnumDictionary.PerimeterType.OuterColumn
                Return $"{InputRessource.PerimeterAsEdgeColumn}"
            Case EnumDictionary.PerimeterType.EdgeInTermsOfSpan
                Return $"{InputRessource.PerimeterAsEdgeColumn}, {InputRessource.EdgeParallelTo} {V("Column.a")}"
            Case EnumDictionary.PerimeterType.EdgeInTermsOfDepth
                Return $"{InputRessource.PerimeterAsEdgeColumn}, {InputRessource.EdgeParallelTo} {V("Column.b")}"
            Case EnumDictionary.PerimeterType.InnenDirekt
                Return $"{InputRessource.CalculatedAsInternalColumn}"
            Case Else
                Return String.Empty
        End Select
    End Function
#End Region

#Region "protected Functions for drawing with PageFrame"
    ''' <summary>
    ''' Convenience form that always ends the row.
    ''' </summary>
    Protected Overridable Sub PrintLine(ByRef g As Graphics, description As String, symbolText As String, symbolIndex As String, value As String, measurementUnitSymbol As String)
        PrintLine(g, description, symbolText, symbolIndex, value, measurementUnitSymbol, True)
    End Sub

    Protected Overridable Sub PrintLine(ByRef g As Graphics, description As String, symbolText As String, symbolIndex As String, value As String, measurementUnitSymbol As String, crlf As Boolean)
        ' Builds one row of the three-column layout. The description is followed by a tab to
        ' tabDescription and the symbol with its index as a subscript. Then come a tab to
        ' tabVarname and "=", and a tab to ar with the value and unit. With crlf False the next
        ' output continues on the same row.
        _PageFrame.OutTextRowf(g, $"{description}</TAB/{tabDescription}/>{symbolText}</BOT/{symbolIndex}/></TAB/{tabVarname}/>=</TAB/{ar}/>{value} {measurementUnitSymbol}", crlf)
    End Sub

    Protected Overridable Sub PrintLine(ByRef g As Graphics, varName As String, formula As String, value As String, Optional crlf As Boolean = True)
        ' Without a formula the variable is followed directly by the "=" column. With one, the row
        ' reads "name = formula" before the "=" column and value, so a long formula can run into
        ' the tabVarname position.
        If String.IsNullOrEmpty(formula) Then
            _PageFrame.OutTextRowf(g, $"{varName} </TAB/{tabVarname}/>=</TAB/{ar}/>{value}", crlf)
        Else
            _PageFrame.OutTextRowf(g, $"{varName} = {formula}</TAB/{tabVarname}/>=</TAB/{ar}/>{value}", crlf)
        End If
    End Sub

    ''' <summary>
    ''' Prints a free comparison such as "actual = 35 cm &gt; 30 cm = allowable". No tab stops are
    ''' used, and the row always ends.
    ''' </summary>
    Protected Overridable Sub PrintLine(ByRef g As Graphics, leftComparePart As String, compareChar As Char, rightComparePart As String)
        _PageFrame.OutTextRowf(g, $"{leftComparePart} {compareChar} {rightComparePart}")
    End Sub

    ''' <summary>
    ''' Writes the pieces separately without ending the row. The optional description starts at the
    ''' left edge, and the operand goes at tabDescription, "=" at tabVarname and the value at ar.
    ''' Only the last call honours crlf, so an empty description or a Nothing operand just leaves
    ''' that column blank.
    ''' </summary>
    Protected Overridable Sub PrintLine(ByRef g As Graphics, description As String, operand As IOperand, value As String, Optional crlf As Boolean = True)
        If Not String.IsNullOrEmpty(description) Then
            _PageFrame.OutTextRowf(g, description, False)
        End If
        If operand IsNot Nothing Then
            _PageFrame.OutTextRowf(g, T(V(operand), tabDescription), False)
        End If
        _PageFrame.OutTextRowf(g, T("=", tabVarname), False)
        _PageFrame.OutTextRowf(g, T(value, ar), crlf)
    End Sub

    ''' <summary>
    ''' Starts a new page when fewer rows remain than the block needs. For example, with 5 rows left
    ''' and 8 requested the block begins on the next page; with 8 left it stays.
    ''' </summary>
    Protected Sub CheckPagination(lines As Integer)
        If PageFrame.RowDistanceToPageEnd < lines Then PageFrame.NewPage()
    End Sub
#End Region

    ''' <summary>
    ''' Sections print in a fixed order. Each is Overridable, so a subclass can change a section's
    ''' content without changing the order.
    ''' </summary>
    Public Overridable Sub PrintInput(g As Graphics, Page As Integer) Implements ISpecificPrinting.PrintInput
        With _PageFrame
            ' Any exception from a section is caught here, so the remaining sections are skipped
            ' while the closing LineRow below still draws.
            Try
                If Pos.Common.Comment.Length > 0 Then
                    ' The underlined label is written without ending the row, so the comment text
                    ' can start beside it.
                    PageFrame.OutTextRowf(g, $"</UNL/{InputRessource.Remark}/>", False)
                    ' Measures the label's width plus one unit, then narrows ClientBound from the
                    ' left by that amount. The wrapped comment rows then all start to the right of
                    ' the label instead of under it.
                    Dim w = g.MeasureString(InputRessource.Remark, PageFrame.Font).Width + 1
                    Dim cb = PageFrame.ClientBound
                    PageFrame.ClientBound = New RectangleF(PageFrame.ClientBound.X + w, PageFrame.ClientBound.Y, PageFrame.ClientBound.Width - w, PageFrame.ClientBound.Height)
                    PageFrame.OutTextMultiRowf(g, Pos.Common.Comment)
                    ' The original bounds must be restored, or every following section would stay
                    ' indented by the label width.
                    PageFrame.ClientBound = cb
                    PageFrame.OutTextRow()
                End If

                ' UnitCase selects the case description, and the slab type is appended on the same
                ' row.
                PrintCaseDescription(g, Pos.Common.UnitCase)
                .OutTextRow()
                PrintLoads(g)
                PrintSlab(g)
                PrintColumn(g)
                PrintConcretCover(g)
                PrintMaterial(g)
                PrintReinforcement(g)
                PrintOpenings(g)
            Catch ex As Exception

            End Try

            .LineRow(g)
        End With
    End Sub

    ''' <summary>
    ''' geoCase values 1 to 11 each select a text. Cases 2 and 3 share one text and append the
    ''' Column.a or Column.b symbol to tell them apart. Any other value prints an empty string.
    ''' </summary>
    Protected Overridable Sub PrintCaseDescription(ByRef g As Graphics, geoCase As Integer)
        Dim s As String = String.Empty
        Select Case geoCase
            Case 1
                s = InputRessource.DescriptionGeoCase1
            Case 2
                s = String.Concat(InputRessource.DescriptionGeoCase23, V("Column.a"))
            Case 3
                s = String.Concat(InputRessource.DescriptionGeoCase23, V("Column.b"))
            Case 4
                s = InputRessource.DescriptionGeoCase4
            Case 5
                s = InputRessource.DescriptionGeoCase5
            Case 6
                s = InputRessource.DescriptionGeoCase6
            Case 7
                s = InputRessource.DescriptionGeoCase7
            Case 8
                s = InputRessource.DescriptionGeoCase8
            Case 9
                s = InputRessource.DescriptionGeoCase9
            Case 10
                s = InputRessource.DescriptionGeoCase10
            Case 11
                s = InputRessource.DescriptionGeoCase11
        End Select
        ' Written without ending the row, so the slab-type note below lands on the same line at
        ' Current.X.
        _PageFrame.OutTextRowf(g, s, False)
        ' Four slab types append a bold note in parentheses after the case text. For any other
        ' type the Else branch only has to close the row left open above.
        Select Case Pos.Geometry.Slab.SlabType
            Case SlabTyp.CastInSituSlab : _PageFrame.OutTextRowf(g, _PageFrame.Current.X, _PageFrame.Row, $"  (</BOLD/{InputRessource.CastInSituSlab}/>)")
            Case SlabTyp.PrefabricatedSlab : _PageFrame.OutTextRowf(g, _PageFrame.Current.X, _PageFrame.Row, $"  (</BOLD/{InputRessource.PrefabricatedSlab}/>)")
            Case SlabTyp.BottomPlate : _PageFrame.OutTextRowf(g, _PageFrame.Current.X, _PageFrame.Row, $"  (</BOLD/{InputRessource.FloorSlab}/>)")
            Case SlabTyp.SingleFoundation : _PageFrame.OutTextRowf(g, _PageFrame.Current.X, _PageFrame.Row, $"  (</BOLD/{InputRessource.Foundation}/>)")
            Case Else
                _PageFrame.OutTextRow()
        End Select
    End Sub

    ''' <summary>
    ''' Prints the openings as a five-column text grid (number, dx, dy, xs, ys). It does nothing
    ''' when the position has no openings.
    ''' </summary>
    Protected Overridable Sub PrintOpenings(ByRef g As Graphics)

        Dim pf As PageFrame = _PageFrame

        Dim openingList As OpeningList = Pos.Geometry.OpeningsList
        If openingList.Count > 0 Then
            With pf
                Dim descriptionWidth As Double
                Dim valueColoumPattern As String
                Dim measurementUnitSymbol As String
                Dim Tabs() As String
                'Koordinatenspalte
                descriptionWidth = (.ClientBound.Width - tabDescription) / 5

                'Koordinatenzeile
                valueColoumPattern = ""
                ' Splits the width right of tabDescription into five equal columns and builds a
                ' String.Format pattern with one tab stop per column. For example, a client width
                ' of 180 gives (180 - 80) / 5 = 20, so the placeholders {0}..{4} sit at tabs 80,
                ' 100, 120, 140 and 160.
                For x As Integer = 0 To 4
                    valueColoumPattern = valueColoumPattern &
                                        $"</TAB/{tabDescription + x * descriptionWidth}/>" &
                                        "{" & x & "}"
                Next
                ' The heading carries the main linear unit, so the opening values below are
                ' printed bare.
                measurementUnitSymbol = $"{InputRessource.Openings} [{CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol}]:"

                ' The dui/dua summary is printed only when the position's results implement
                ' IOpeningResult. Otherwise the heading stands alone.
                If TypeOf Pos.Results Is IOpeningResult Then
                    Dim r As IOpeningResult = DirectCast(Pos.Results, IOpeningResult)
                    PrintLine(g, measurementUnitSymbol,
                             $"{S("D")}ui / {S("D")}ua", String.Empty,
                             $"{r.dui.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol} / {r.dua.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol}",
                             String.Empty)
                Else
                    .OutTextRowf(g, $"{measurementUnitSymbol}")
                End If

                ' Column headers take the variable names from the service and extend each index
                ' with ",n" to mark the per-opening value.
                Tabs = {
                    $"{"n"}",
                    $"{locVarNameService.Items("Opening.dx").Name}</BOT/{locVarNameService.Items("Opening.dx").Index},n/>",
                    $"{locVarNameService.Items("Opening.dy").Name}</BOT/{locVarNameService.Items("Opening.dy").Index},n/>",
                    $"{locVarNameService.Items("Opening.xs").Name}</BOT/{locVarNameService.Items("Opening.xs").Index},n/>",
                    $"{locVarNameService.Items("Opening.ys").Name}</BOT/{locVarNameService.Items("Opening.ys").Index},n/>"
                }
                ' The String array is passed as the format arguments, filling the five tabbed
                ' placeholders in order.
                .OutTextRowf(g, String.Format(valueColoumPattern, Tabs))
                ' The underline starts at tabDescription and spans 4.6 column widths, ending short
                ' of the fifth column's right edge.
                .LineRow(g, tabDescription, 4.6 * descriptionWidth)

                'Werte
                For o As Integer = 0 To openingList.Count - 1
                    ' Rows are numbered from 1. Values are converted to the main linear unit and
                    ' written with default Double formatting, unlike PrintOpeningsTable, which
                    ' applies the unit's configured format.
                    Tabs = {
                        $"{o + 1}",
                        $"{openingList(o).dx(locAppMeasureUnit.MainLinearUnit)}",
                        $"{openingList(o).dy(locAppMeasureUnit.MainLinearUnit)}",
                        $"{openingList(o).xs(locAppMeasureUnit.MainLinearUnit)}",
                        $"{openingList(o).ys(locAppMeasureUnit.MainLinearUnit)}"
                    }
                    .OutTextRowf(g, String.Format(valueColoumPattern, Tabs))
                Next 'for
            End With
        End If
    End Sub

    ''' <summary>
    ''' Draws the openings as a grid Table with a header row plus one row per opening. It returns
    ''' immediately when there are none.
    ''' </summary>
    Protected Overridable Sub PrintOpeningsTable(ByRef g As Graphics)

        Dim pf As PageFrame = _PageFrame

        Dim openingList As OpeningList = Pos.Geometry.OpeningsList

        If openingList.Count = 0 Then Return

        With pf
            ' The table is drawn only when the current row lies on the page being rendered.
            ' Otherwise only the row cursor is advanced by the table's estimated height, so later
            ' output keeps the same row positions on every page pass.
            If .Page = .PageOfRow(.Row) Then
                Dim left As Single
                Dim width As Single
                .OutTextRow()

                ' The table spans from TabStop past the client left edge to one unit short of the
                ' right edge.
                left = CSng(.ClientBound.Left + _TabStop)
                width = CSng(.ClientBound.Right - left - 1)
                Dim OpeningsTable As New Table
                OpeningsTable.Font = .Font
                OpeningsTable.LineWidth = 0.25
                OpeningsTable.FixedCols = 0

                OpeningsTable.ColorFixed = Color.FromArgb(192, 192, 255)
                OpeningsTable.OptimizedForFax = _PrintingOptions.OptimizedForFax
                OpeningsTable.ColorBlackWhite = _PrintingOptions.ColorBlackWhite
                ' The table height is estimated as (openings + 1) rows of 0.75 times the font
                ' size, with 5 columns. The same formula reappears in the row advance below, so
                ' both branches move the cursor alike.
                OpeningsTable.Init(left, .Current.Y, width, (openingList.Count + 1) * .Font.Size * 0.75, 5, openingList.Count + 1)

                If TypeOf Pos.Results Is IOpeningResult Then
                    Dim r As IOpeningResult = DirectCast(Pos.Results, IOpeningResult)
                    .OutTextRowf(g, $"</TAB/{_TabStop}/></SYM/D/>ui = {r.dui.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol}    </SYM/D/>ua = {r.dua.ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))} {CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol}")
                    ' The row advance from the dui/dua line is undone. The cursor advance after
                    ' drawing is then counted from the table's start row only.
                    .Row -= 1
                End If

                OpeningsTable.Draw(g)

                OpeningsTable.fTextMatrix(g, 0, 0, $"{"n"}", FontStyle.Regular)
                OpeningsTable.fTextMatrix(g, 0, 1, $"{locVarNameService.Items("Opening.dx").Name}</BOT/{locVarNameService.Items("Opening.dx").Index},n/>", FontStyle.Regular)
                OpeningsTable.fTextMatrix(g, 0, 2, $"{locVarNameService.Items("Opening.dy").Name}</BOT/{locVarNameService.Items("Opening.dy").Index},n/>", FontStyle.Regular)
                OpeningsTable.fTextMatrix(g, 0, 3, $"{locVarNameService.Items("Opening.xs").Name}</BOT/{locVarNameService.Items("Opening.xs").Index},n/>", FontStyle.Regular)
                OpeningsTable.fTextMatrix(g, 0, 4, $"{locVarNameService.Items("Opening.ys").Name}</BOT/{locVarNameService.Items("Opening.ys").Index},n/>", FontStyle.Regular)

                ' Data rows start at grid row 1 because row 0 holds the headers, hence the o - 1
                ' index into the list.
                For o As Integer = 1 To openingList.Count
                    OpeningsTable.fTextMatrix(g, o, 0, $"{o.ToString}", FontStyle.Regular)
                    OpeningsTable.fTextMatrix(g, o, 1, $"{openingList(o - 1).dx(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))}", FontStyle.Regular)
                    OpeningsTable.fTextMatrix(g, o, 2, $"{openingList(o - 1).dy(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))}", FontStyle.Regular)
                    OpeningsTable.fTextMatrix(g, o, 3, $"{openingList(o - 1).xs(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))}", FontStyle.Regular)
                    OpeningsTable.fTextMatrix(g, o, 4, $"{openingList(o - 1).ys(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit)))}", FontStyle.Regular)
                Next
                ' Converts the table height into rows, rounded to one decimal with banker's
                ' rounding, and adds one spacing row.
                If openingList.Count > 0 Then .Row += System.Math.Round((OpeningsTable.Height / .HeightRow), 1, MidpointRounding.ToEven) + 1
            ElseIf openingList.Count > 0 Then
                ' Mirrors the drawn branch without drawing. For example, with 3 openings, font
                ' size 8 and row height 4, the estimate is 4 * 8 * 0.75 / 4 = 6 rows, plus 2.
                .Row += System.Math.Round((openingList.Count + 1) * .Font.Size * 0.75 / .HeightRow, 1, MidpointRounding.ToEven) + 1 + 1
            End If
        End With

    End Sub

    ''' <summary>
    ''' Prints the slab reinforcement according to the input option chosen. Each branch casts
    ''' RhoProvider to the class of that option, so a provider of another class makes the cast
    ''' throw.
    ''' </summary>
    Protected Overridable Sub PrintReinforcement(ByRef g As Graphics)
        Dim s1, s2, s3 As String
        Select Case Pos.Geometry.Slab.ReinforcementInputOptionIndex
            Case EInputOptionsReinforcement.Area
                ' Area option: asX and asY are printed in the surface unit per metre. Each is
                ' followed by the matching x or y reinforcement ratio in percent, then the overall
                ' ratio on its own row.
                s1 = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asX(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                s2 = $"{CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit).Symbol}/m"
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX)} %)"
                PrintLine(g, InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asX").Name, locVarNameService.Items("reinfArea.asX").Index, s1, $"{s2} {s3}")

                s1 = CType(Pos.Geometry.Slab.RhoProvider, reinfArea).asY(locAppMeasureUnit.AsSurfaceUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.AsSurfaceUnit))
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY)} %)"
                PrintLine(g, InputRessource.AreaOfReinforcement, locVarNameService.Items("reinfArea.asY").Name, locVarNameService.Items("reinfArea.asY").Index, s1, $"{s2} {s3}")

                s1 = F(Pos.Geometry.Slab.RhoProvider.GetRoh)
                s2 = $"%"
                PrintLine(g, InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, s1, s2)
            Case EInputOptionsReinforcement.BarCountAndDiameter
                ' Count-and-diameter option: the rows show bar count then diameter in the slab
                ' linear unit. The description column carries the combined label, so the symbol
                ' columns stay empty.
                s1 = $"{CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarCountX.ToString} </SYM/#198/>{CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))}"
                s2 = ""
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX)} %)"
                PrintLine(g, $"{InputRessource.CountXY} x {InputRessource.DiameterXY} {InputRessource.InTheXDirection}", String.Empty, String.Empty, s1, $"{s2} {s3}")

                s1 = $"{CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).BarcountY.ToString} </SYM/#198/>{CType(Pos.Geometry.Slab.RhoProvider, BarCountAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))}"
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY)} %)"
                PrintLine(g, $"{InputRessource.CountXY} x {InputRessource.DiameterXY} {InputRessource.InTheYDirection}", String.Empty, String.Empty, s1, $"{s2} {s3}")

                s1 = F(Pos.Geometry.Slab.RhoProvider.GetRoh)
                s2 = $"%"
                PrintLine(g, InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, s1, s2)
            Case EInputOptionsReinforcement.BarDistanceAndDiameter
                ' Distance-and-diameter option: the rows show diameter over bar spacing, both in
                ' the slab linear unit, with the unit symbol before the ratio note.
                s1 = $"</SYM/#198/>{CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))} / {CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceX(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))}"
                s2 = $"{CType(locAppMeasureUnit.SlabLinearUnit, MeasurementUnit).Symbol}"
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoX"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohX)} %)"
                PrintLine(g, $"{InputRessource.DiameterXY} / {InputRessource.DistanceXY}", String.Empty, String.Empty, s1, $"{s2} {s3}")

                s1 = $"</SYM/#198/>{CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).DiameterY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))} / {CType(Pos.Geometry.Slab.RhoProvider, BarDistanceAndDiameter).BarDistanceY(locAppMeasureUnit.SlabLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.SlabLinearUnit))}"
                s3 = $"({V(locVarNameService.Items("rhoSimple.RhoY"))} = {F(Pos.Geometry.Slab.RhoProvider.GetRohY)} %)"
                PrintLine(g, $"{InputRessource.DiameterXY} / {InputRessource.DistanceXY}", String.Empty, String.Empty, s1, $"{s2} {s3}")

                s1 = F(Pos.Geometry.Slab.RhoProvider.GetRoh)
                s2 = $"%"
                PrintLine(g, InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, s1, s2)
            Case EInputOptionsReinforcement.Ratio
                ' Ratio option: the ratio is printed with up to three decimals. The equal asX =
                ' asY area shown beside it is rho times dm in cm, read as cm² and converted to the
                ' surface unit. For example, a ratio of 0.8 with dm = 25 cm gives 20 cm² per
                ' metre.
                s1 = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple).Rho.ToString("0.0##")
                s3 = $"({locVarNameService.Items("reinfArea.asX").Name}</bot/{locVarNameService.Items("reinfArea.asX").Index}/> = {locVarNameService.Items("reinfArea.asY").Name}</bot/{locVarNameService.Items("reinfArea.asY").Index}/> = {F(Surface.Convert(Pos.Geometry.Slab.RhoProvider.GetRohX * Pos.Geometry.Slab.dm.Value(Linear.cm), Surface.cm2, locAppMeasureUnit.AsSurfaceUnit), locAppMeasureUnit.Format(CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit)))} {CType(locAppMeasureUnit.AsSurfaceUnit, MeasurementUnit).Symbol}/m)"
                s2 = $"%"
                PrintLine(g, InputRessource.ReinforcementRatio, locVarNameService.Items("rhoSimple.Rho").Name, locVarNameService.Items("rhoSimple.Rho").Index, s1, $"{s2} {s3}")
        End Select

    End Sub

    ''' <summary>
    ''' Prints the punching load, the load increase factor and, for ground slabs with soil pressure,
    ''' the soil pressure and PrintPunchingArea's output.
    ''' </summary>
    Protected Overridable Sub PrintLoads(ByRef g As Graphics)
        Dim s1 As String
        Dim s2 As String

        s1 = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))
        s2 = CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit).Symbol
        PrintLine(g, InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, s1, s2)

        ' The stored percentage is turned into a factor. For example, 10 % prints as "1.10" and 0
        ' % as "1.00".
        s1 = (1 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100).ToString("0.00")
        s2 = String.Empty
        PrintLine(g, InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, s1, s2)

        ' Soil pressure and the punching area are printed only for ground slabs (SlabTyp.BottomPlate) with σ0 above
        ' zero.
        If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate AndAlso Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
            s1 = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
            s2 = CType(locAppMeasureUnit.DistributedloadUnit, MeasurementUnit).Symbol
            PrintLine(g, InputRessource.SoilPressure, "</sym/s/>", "0", s1, s2)

            PrintPunchingArea(g)
        End If
    End Sub

    ''' <summary>
    ''' Hook called from PrintLoads only in the ground-slab case with positive soil pressure. It
    ''' prints nothing here.
    ''' </summary>
    Protected Overridable Sub PrintPunchingArea(ByRef g As Graphics)

    End Sub


    ''' <summary>
    ''' Prints slab thickness h and mean effective depth dm, both in the main linear unit.
    ''' </summary>
    Protected Overridable Sub PrintSlab(ByRef g As Graphics)
        Dim s1 As String
        Dim s2 As String

        'Deckenstärke  h = .....cm
        s1 = Pos.Geometry.Slab.h.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
        PrintLine(g, InputRessource.SlabThickness, locVarNameService.Items("Slab.h").Name, locVarNameService.Items("Slab.h").Index, s1, s2)

        'Mittlere statische Nutzhöhe:  d = ....cm
        s1 = Pos.Geometry.Slab.dm.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        ' s2 still holds the main linear unit symbol from the thickness row.
        PrintLine(g, InputRessource.EffectiveHeight, locVarNameService.Items("Slab.dm").Name, locVarNameService.Items("Slab.dm").Index, s1, s2)
    End Sub

    ''' <summary>
    ''' Chooses which column or wall dimensions to print from UnitCase. Unit case values not listed,
    ''' such as 11, print no dimensions.
    ''' </summary>
    Protected Overridable Sub PrintColumn(ByRef g As Graphics)
        Dim s1, s2, s3, s4 As String

        Select Case Pos.Common.UnitCase
            Case 1, 10 'Case 1: Kante Wand / Kante Wand -> Columnbreite (b)
                'Stützenbreite b
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnWidth, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
                'Stützenstärke a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.ColumnThickness, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
            Case 2 '2  Fenster / Kante Wand
                'Stützenbreite b
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnWidth, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
                'Stützenstärke a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.ColumnThickness, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
                'Kantabstand e
                s1 = Pos.Geometry.Column.e(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.e_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                ' One row carries both edge distance and inclination. Indices 3, 11, 12 give
                ' "distance / inclination" in the description column; 4 and 5 give the variable
                ' with its subscript; 8 gives α. Indices 0, 1, 2 are the three tabs, and 6, 7, 10,
                ' 13 give "value unit / angle °". Indices 9 and 11 are empty strings.
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.e").Name, locVarNameService.Items("Column.e").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
            Case 3
                'Columnbreite b
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnWidth, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
                'Stützenstärke a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.ColumnThickness, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
                'Kantabstand c
                s1 = Pos.Geometry.Column.c(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.c_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                ' Same row layout as the edge-distance row, using Column.c and its angle instead
                ' of Column.e.
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.c").Name, locVarNameService.Items("Column.c").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
            Case 4
                'Columnbreite b
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnWidth, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
                'Stützenstärke a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.ColumnThickness, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
                'Kantabstand c
                s1 = Pos.Geometry.Column.c(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.c_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.c").Name, locVarNameService.Items("Column.c").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
                'Kantabstand e
                s1 = Pos.Geometry.Column.e(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.e_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.e").Name, locVarNameService.Items("Column.e").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
            Case 5
                'Figur 5 - Columndiameter
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnDiameter, locVarNameService.Items("Column.d").Name, locVarNameService.Items("Column.d").Index, s1, s2)
            Case 6 'Figur 6 Columndiameter / Kantabstand e
                'Figur 6 Columndiameter a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnDiameter, locVarNameService.Items("Column.d").Name, locVarNameService.Items("Column.d").Index, s1, s2)
                'Kantabstand e
                s1 = Pos.Geometry.Column.e(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.e_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.e").Name, locVarNameService.Items("Column.e").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
                PrintLine(g, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.e").Name, locVarNameService.Items("Column.e").Index, s1, s2)
            Case 7 'Figur 7 Columndiameter / Kantabstand c
                'Figur 7 Columndiameter a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.ColumnDiameter, locVarNameService.Items("Column.d").Name, locVarNameService.Items("Column.d").Index, s1, s2)
                'Kantabstand c
                s1 = Pos.Geometry.Column.c(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.c_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.c").Name, locVarNameService.Items("Column.c").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
                'Kantabstand e
                s1 = Pos.Geometry.Column.e(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s3 = Pos.Geometry.Column.e_Angle(Degree.DEG).ToString
                s4 = CType(Degree.DEG, MeasurementUnit).Symbol
                _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {13}", tabDescription, tabVarname, ar, InputRessource.DistanceFromEdge, locVarNameService.Items("Column.e").Name, locVarNameService.Items("Column.e").Index, s1, s2, "α", "", s3, "", InputRessource.Inclination, s4))
            Case 8 'Figur 7 Wandstärke
                'Figur 7 Wandsstärke b
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.WallThickness, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
                'Einflußbreite a
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.SpreadOfInfluence, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
            Case 9 'Figur 8 Wandbreite b Einflußbreite a
                'Einflußbreite a
                s1 = Pos.Geometry.Column.b(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                s2 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
                PrintLine(g, InputRessource.SpreadOfInfluence, locVarNameService.Items("Column.a").Name, locVarNameService.Items("Column.a").Index, s1, s2)
                'Wandbreite b
                s1 = Pos.Geometry.Column.a(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
                PrintLine(g, InputRessource.WallThickness, locVarNameService.Items("Column.b").Name, locVarNameService.Items("Column.b").Index, s1, s2)
        End Select
    End Sub

    ''' <summary>
    ''' Prints top and bottom concrete cover on one row in the main linear unit.
    ''' </summary>
    Protected Overridable Sub PrintConcretCover(ByRef g As Graphics)
        Dim s1, s2, s3 As String

        'Betondeckung  co / cu
        s1 = Pos.Geometry.Slab.Co.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        s2 = Pos.Geometry.Slab.Cu.Value(locAppMeasureUnit.MainLinearUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.MainLinearUnit))
        s3 = CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit).Symbol
        ' Index 7, the unit symbol, is used twice, so both covers carry it. Indices 11 and 12 add
        ' the top/bottom wording to the description.
        _PageFrame.OutTextRowf(g, String.Format("{3} {11} / {12}</TAB/{0}/>{4}</BOT/{5}/> / {8}</BOT/{9}/></TAB/{1}/>=</TAB/{2}/>{6} {7} / {10} {7}", tabDescription, tabVarname, ar, InputRessource.ConcreteCover, locVarNameService.Items("Slab.co").Name, locVarNameService.Items("Slab.co").Index, s1, s3, locVarNameService.Items("Slab.cu").Name, locVarNameService.Items("Slab.cu").Index, s2, InputRessource.Top, InputRessource.Bottom))

    End Sub

    ''' <summary>
    ''' Prints concrete and steel on one row with empty symbol columns.
    ''' </summary>
    Protected Overridable Sub PrintMaterial(ByRef g As Graphics)
        Dim s1, s2 As String

        'Beton und Stahl
        s1 = $"{Pos.Geometry.Slab.Concrete} / {V(locVarNameService.Items($"Slab.Steel.{Pos.Geometry.Slab.Steel}"))}"
        s2 = String.Empty
        PrintLine(g, InputRessource.ConcreteSteel, String.Empty, String.Empty, s1, s2)
    End Sub

    ''' <summary>
    ''' Print anchor diameter
    ''' </summary>
    ''' <returns>String containing the anchor diameter</returns>
    Public Function GetAnchorCountOfDiameter(ByRef anchorDiameter As Linear, anchorResult As IDefaultAnchorResults) As String
        ' Returns the anchor count stored for the given diameter as text. The diameter is matched
        ' on its SI value in metres, so 0.012 selects AnchorCount12.
        Dim anchorCount As String
        ' Cases compare Double values exactly, and only the seven listed diameters match. Any
        ' other value, including one that differs only by rounding, returns "0".
        Select Case anchorDiameter.ValueSI
            Case 0.01
                anchorCount = anchorResult.AnchorCount10.ToString()
            Case 0.012
                anchorCount = anchorResult.AnchorCount12.ToString()
            Case 0.014
                anchorCount = anchorResult.AnchorCount14.ToString()
            Case 0.016
                anchorCount = anchorResult.AnchorCount16.ToString()
            Case 0.018
                anchorCount = anchorResult.AnchorCount18.ToString()
            Case 0.02
                anchorCount = anchorResult.AnchorCount20.ToString()
            Case 0.025
                anchorCount = anchorResult.AnchorCount25.ToString()
            Case Else
                anchorCount = 0.ToString()
        End Select
        Return anchorCount
    End Function

    ''' <summary>
    ''' Mulitplication sign with blank characters + real max sign character
    ''' </summary>
    Protected ReadOnly Property Dot As String
        Get
            ' The multiplication dot with a space on each side, for inline formulas.
            Return " " & CDot & " "
        End Get
    End Property

    Protected ReadOnly Property CDot As Char
        Get
            Return CChar("·")
        End Get
    End Property

    ''' <summary>
    ''' Returns punching load formatted depending on the distributed load existence
    ''' </summary>
    Protected ReadOnly Property VEdFormat As String
        Get
            ' With soil pressure above zero the load symbol becomes V with subscript "Ed, Red".
            ' Otherwise it is the standard VEd variable name from the service.
            If Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
                Return "V" & D("Ed, Red")
            Else
                Return V("StaticLoad.VEd")
            End If
        End Get
    End Property

	''' <summary>
	''' Prints the calculations regarding the diameter of the steel bars with collision 
	''' </summary>
	Protected Overridable Sub PrintVRdSy(ByRef g As Graphics, results As IDefaultResult)
        ' Compares the two values after rounding both to one decimal, so the printed sign matches
        ' the printed numbers. For example, 123.44 and 123.36 both become 123.4 and print "=".
        Dim messagStr As Char = " "c
        Dim VRdSy As Double = System.Math.Round(results.VRdSy, 1)
        Dim VEdBetaFactor As Double = System.Math.Round(results.VEdBetaFactor, 1)

        If VRdSy < VEdBetaFactor Then
			messagStr = "<"c
		ElseIf VRdSy > VEdBetaFactor Then
			messagStr = ">"c
		Else
			messagStr = "="c
		End If
		' The row shows the formula, VRdSy with its unit, the comparison sign and VEdBetaFactor,
		' then the load symbol times the factor symbol, with Nue in two decimals at the end. The
		' values themselves are printed unrounded in the unit's own format.
		_PageFrame.OutTextRowf(g, "V</bot/Rd,sy/> = m</sym/#215/>n</sym/#215/>A</bot/A/></sym/#215/>f</bot/yd/>/</sym/h/> = " & V(results.VRdSy, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit), True, "") & " " & messagStr & " " & V(results.VEdBetaFactor, CType(locAppMeasureUnit.PointloadUnit, MeasurementUnit), True, "") & " = " & VEdFormat & "</sym/#215/> </sym/b/>   (</sym/h/> = " & Format(results.Nue, "0.00") & ")")
	End Sub

	''' <summary>
	''' Prints the type setup and the chosen elements 
	''' </summary>
	Protected Sub PrintElements(ByRef g As Graphics, results As IDefaultTypeResult)
        ' Empty or Nothing type names print as "---", so the row always shows both halves of "in /
        ' out".
        Dim typeInName = results.TypeIn
        Dim typeOutName = results.TypeOut

        If String.IsNullOrEmpty(typeInName) Then
            typeInName = "---"
        End If

        If String.IsNullOrEmpty(typeOutName) Then
            typeOutName = "---"
        End If

        ' The label stays on an open row and the type text is placed on the same row.
        _PageFrame.OutTextRowf(g, $"{InputRessource.TypeChosen}:", False)

        Dim s = $"{typeInName} / {typeOutName}"
        Dim sz As SizeF = g.MeasureString(s, PageFrame.Font)
		' The type text starts at tabDescription unless that would push it past the right bound;
		' then it is right-aligned. For example, with left 0, right 180 and a width of 120,
		' Min(80, 60) places it at 60.
		PageFrame.OutTextRowf(g, CSng(System.Math.Min(PageFrame.ClientBound.Left + tabDescription, PageFrame.ClientBound.Right - sz.Width)), PageFrame.Row, s)
	End Sub

    ''' <summary>
    ''' Prints the margin between the bars of the element  
    ''' </summary>
    Protected Sub PrintElementMargin(ByRef g As Graphics, results As IDefaultTypeResult)
        ' Prints the maximum inner and outer tangential element distances. For each side where the
        ' distance exceeds the allowed margin, a comparison row follows.
        Dim pf As PageFrame = PageFrame
        pf.OutTextRow()
        ' Requires the service container to provide an IArrangementService; a missing service
        ' leaves this reference Nothing.
        Dim arrangmentService = ServiceContainer.GetService(Of IArrangementService)

        Dim tangential_In = V(arrangmentService.GetMaxTangentialDistanceInSide(locAppMeasureUnit.MainLinearUnit), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")
        Dim tangential_Out = V(arrangmentService.GetMaxTangentialDistanceOutSide(locAppMeasureUnit.MainLinearUnit), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")
        ' The "=" is placed 20 units before TabStop, so TabStop must be set for this row to line
        ' up.
        pf.OutTextRowf(g, $"{InputRessource.ElementDistanceInnerOuter} </tab/{TabStop - 20}/> = {tangential_In} / {tangential_Out}")

        ' Only a strict excess prints the inner comparison. For example, 35 cm against a margin of
        ' 30 cm prints "35 cm > 30 cm", while equal values print nothing. The outer side is
        ' checked the same way below.
        If arrangmentService.GetMaxTangentialDistanceInSide(locAppMeasureUnit.MainLinearUnit) > results.ElementMarginInside Then
            Dim inside As String = $"{InputRessource.ActualTangentialDistance} ({InputRessource.Inside}) = {V(arrangmentService.GetMaxTangentialDistanceInSide(locAppMeasureUnit.MainLinearUnit), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")}"
            Dim compareInside As String = $"{V(results.ElementMarginInside, CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")} = {InputRessource.AllowableTangentialDistance} ({InputRessource.Inside})"
            PrintLine(g, inside, ">"c, compareInside)
        End If
        If arrangmentService.GetMaxTangentialDistanceOutSide(locAppMeasureUnit.MainLinearUnit) > results.ElementMarginOutside Then
            Dim outside As String = $"{InputRessource.ActualTangentialDistance} ({InputRessource.Outside}) = {V(arrangmentService.GetMaxTangentialDistanceOutSide(locAppMeasureUnit.MainLinearUnit), CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")}"
            Dim compareOutside As String = $"{V(results.ElementMarginOutside, CType(locAppMeasureUnit.MainLinearUnit, MeasurementUnit), True, "")} = {InputRessource.AllowableTangentialDistance} ({InputRessource.Outside})"
            PrintLine(g, outside, ">"c, compareOutside)
        End If
    End Sub

	''' <summary>
	''' Prints calculations only as 'Bondproof'
	''' </summary>
	Protected Overridable Sub PrintBoundProof(ByRef g As Graphics, page As Integer, results As IList(Of IBondProofValues))
        ' Prints the bond verification: a two-column header for the two lattice girders, joint
        ' roughness, deductible load, load factor and up to two blocks of per-perimeter values. A
        ' new page is started first when fewer than 10 rows remain.
        Dim pf As PageFrame = PageFrame
        If pf.RowDistanceToPageEnd < 10 Then
            pf.NewPage()
        End If

        ' pw is half the client width, where the right-hand column starts. tij (50) is the offset
        ' of a value from its label within each column.
        Dim pw As Double = _PageFrame.ClientBound.Width / 2
        Dim tij As Double = 50
        pf.OutTextRow()
        pf.OutTextRowf(g, $"{U(BondVerification.di)}", False)
        Dim r As Integer
        ' Proof types other than the three listed leave the heading without a suffix.
        Select Case Pos.LatticeBeam.BoundProofType
            Case EBondProofTypes.HdbOptionalLatticeGriders
                pf.OutTextRow(g, pf.Current.X + 5, pf.Row, $"({BondVerification.HDBOptionalLatticeGirders})")
            Case EBondProofTypes.HdbWithoutLatticeGriders
                pf.OutTextRow(g, pf.Current.X + 5, pf.Row, $"({BondVerification.HDBWithoutLatticeGirders})")
            Case EBondProofTypes.LatticeGridersOnly
                pf.OutTextRow(g, pf.Current.X + 5, pf.Row, $"({BondVerification.LatticeGirdersOnly})")
        End Select

        pf.OutTextRow()
        ' Column heading row: "MT" sits at tij in the left half, and the shear-truss label and
        ' "ZT" sit at pw and pw + tij in the right half.
        pf.OutTextRowf(g, $"{BondVerification.TrussAssembly}:{T("MT", tij)}{T($"{BondVerification.ShearTruss}:", pw)}{T("ZT", pw + tij)}")
        ' r tracks the lowest row reached by either column, so output continues below the taller
        ' one.
        r = pf.Row

        ' A calculated girder lists diameter, angle and distance. Otherwise only its vRd,sy value
        ' is shown.
        If Pos.LatticeBeam.LatticeGriderServiceability.IsCalculated Then
            Dim s = V(Pos.LatticeBeam.LatticeGriderServiceability.ds(locAppMeasureUnit.SlabLinearUnit), CType(locAppMeasureUnit.SlabLinearUnit, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{BondVerification.Diameter}:{T(s, tij)}")
            s = V(Pos.LatticeBeam.LatticeGriderServiceability.Alfa(Degree.DEG), CType(Degree.DEG, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{BondVerification.Angel}:{T(s, tij)}")
            s = V(Pos.LatticeBeam.LatticeGriderServiceability.r(locAppMeasureUnit.SlabLinearUnit), CType(locAppMeasureUnit.SlabLinearUnit, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{BondVerification.Distance}:{T(s, tij)}")
            r = pf.Row
            ' Steps back over the three rows just written, so the right-hand column prints beside
            ' them instead of below.
            pf.Row -= 3
        Else
            Dim s = V(Pos.LatticeBeam.LatticeGriderServiceability.vRdsy(Distributedload.N_mm2), CType(Distributedload.N_mm2, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"v</bot/Rd,sy/>:{T(s, tij)}")
            r = pf.Row
            ' Steps back over the single vRd,sy row for the same side-by-side layout.
            pf.Row -= 1
        End If

        If Pos.LatticeBeam.LatticeGriderAgainstShear.IsCalculated Then
            Dim s = V(Pos.LatticeBeam.LatticeGriderAgainstShear.ds(locAppMeasureUnit.SlabLinearUnit), CType(locAppMeasureUnit.SlabLinearUnit, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{T($"{BondVerification.Diameter}:", pw)}{T(s, pw + tij)}")
            s = V(Pos.LatticeBeam.LatticeGriderAgainstShear.Alfa(Degree.DEG), CType(Degree.DEG, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{T($"{BondVerification.Angel}:", pw)}{T(s, pw + tij)}")
            ' Keeps whichever column ended lower.
            r = System.Math.Max(pf.Row, r)
        Else
            Dim s = V(Pos.LatticeBeam.LatticeGriderAgainstShear.vRdsy(Distributedload.N_mm2), CType(Distributedload.N_mm2, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{T($"v</bot/Rd,sy/>:", pw)}{T(s, pw + tij)}")
            r = System.Math.Max(pf.Row, r)
        End If
        ' Resumes below both columns.
        pf.Row = r

        ' The roughness choice is printed only when the design code text contains "EC2". Any other
        ' code always prints the rough wording, and an EC2 roughness outside the four listed
        ' values prints nothing.
        If Pos.Common.DesignCode.Contains("EC2") Then
            Select Case Pos.Pririra.SurfaceRoughness
                Case ESurfaceRoughness.rough
                    pf.OutTextRowf(g, $"{BondVerification.JointForcesMay}:{T(BondVerification.rough, 2 * tij)}")
                Case ESurfaceRoughness.smooth
                    pf.OutTextRowf(g, $"{BondVerification.JointForcesMay}:{T(BondVerification.Smooth, 2 * tij)}")
                Case ESurfaceRoughness.VerySmooth
                    pf.OutTextRowf(g, $"{BondVerification.JointForcesMay}:{T(BondVerification.VerySmooth, 2 * tij)}")
                Case ESurfaceRoughness.depressions
                    pf.OutTextRowf(g, $"{BondVerification.JointForcesMay}:{T(BondVerification.Indented, 2 * tij)}")
            End Select
        Else
            pf.OutTextRowf(g, $"{BondVerification.JointForcesMay}:{T(BondVerification.rough, 2 * tij)}")
        End If

        Dim s1 = V(Pos.LatticeBeam.DeductibleLoad(locAppMeasureUnit.DistributedloadUnit), CType(locAppMeasureUnit.DistributedloadUnit, MeasurementUnit), True, "")
        pf.OutTextRowf(g, $"{BondVerification.DeductibleLoad}:{T(s1, 2 * tij)}")

        ' The load increase factor is raised to a minimum by unit case: 1.4 for cases 2, 3, 6 and
        ' 9, and 1.5 for cases 4, 7 and 8. For example, 20 % in case 4 gives 1.20, raised to 1.50
        ' with the minimum-value note. Other cases print the factor unchanged.
        Dim lfi = 1 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100
        Dim reg = String.Empty
        Select Case Pos.Common.UnitCase
            Case 2, 3, 6, 9
                If lfi < 1.4 Then
                    lfi = 1.4
                    reg = " (Mindestwert)"
                End If
            Case 4, 7, 8
                If lfi < 1.5 Then
                    lfi = 1.5
                    reg = " (Mindestwert)"
                End If
        End Select

        pf.OutTextRowf(g, $"{BondVerification.LoadFactorIncrease}:{T($"{lfi.ToString("0.00")}{reg}", 2 * tij)}")

        ' With an empty result list, output stops after the load factor.
        If results.Count > 0 Then
            ' The lever arm is taken from the first result only and printed in cm.
            Dim s = V(results(0).z.Value(Linear.cm), CType(Linear.cm, MeasurementUnit), True, "")
            pf.OutTextRowf(g, $"{BondVerification.InternalLeverArmZ}:{T(s, 2 * tij)}")

            'current element
            pf.OutTextRow()

            'Ausgabe von vier Perimeter als Test
            Dim am As MeasurementUnit(Of Linear) = Linear.cm
            Dim vm As MeasurementUnit(Of Distributedload) = Distributedload.N_mm2
            Dim col5 = 5

            ' At most five perimeters go in the first block. For example, 3 results give tabLast =
            ' 2, and 8 results give tabLast = 4, with the rest in the continued block.
            Dim tabLast As Integer = System.Math.Min(col5, results.Count) - 1

            pf.OutTextRowf(g, B(BondVerification.CaluclatedPerimeter))
            pf.OutTextRowf(g, V("l", "u"), False)

            Dim tab As Double = 15
            Dim tabWidth As Double = 20
            Dim tabMargin As Double = 20
            Dim tabItem As Double = 0
            pf.OutTextRowf(g, $"{V("l", "u")}{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).lu.Value(am), CType(am, MeasurementUnit), False, "")
                ' Each value column starts at tab + tabWidth + tabMargin * i, so columns sit at
                ' 35, 55, 75, 95 and 115. Only the last column ends the row, which is why every
                ' label above is written with crlf False.
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next
            pf.OutTextRowf(g, $"{V("u", String.Empty)}{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).u.Value(am), CType(am, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V("A", "u")}{T($"({CType(Surface.m2, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).Au.Value(Surface.m2), CType(Surface.m2, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRow()
            pf.OutTextRowf(g, B(BondVerification.ActionEffect))
            pf.OutTextRowf(g, $"{V("v", "Ed")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).ved.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V("v", "Ed")}/{V("v", "Rd,max")}{T($"(%)", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                ' The utilisation percentage is ved / vrd_max * 100 with two decimals. For
                ' example, 0.45 / 0.60 gives "75.00". A zero vrd_max yields a non-finite Double
                ' rather than an exception.
                s = F(results(i).ved.Value(vm) / results(i).vrd_max.Value(vm) * 100, "0.00")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next


            pf.OutTextRow()
            pf.OutTextRowf(g, B(BondVerification.Resistance))
            pf.OutTextRowf(g, $"{V("v", "Rd,c")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).vRd_c.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V("v", "Rd,max")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).vrd_max.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V("v", "Rd,sy,HDB")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).vRd_sy_HDB.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V("v", "Rd,sy,MT")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).vRd_sy_MT.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRowf(g, $"{V($"{InputRessource.Required} v", "Rd,sy,ZT")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                s = V(results(i).req_vRd_sy_ZT.Value(vm), CType(vm, MeasurementUnit), False, "")
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next

            pf.OutTextRow()
            pf.OutTextRowf(g, B(BondVerification.MaxGTS))
            pf.OutTextRowf(g, $" s</bot/ZT/>{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
            For i As Integer = 0 To tabLast
                ' The required truss spacing values are wrapped in bold so they stand out from the
                ' rest of the table.
                s = B(V(results(i).req_Distance_ZT.Value(am), CType(am, MeasurementUnit), False, ""))
                tabItem = tab + tabWidth + tabMargin * i
                pf.OutTextRowf(g, T(s, tabItem), (i = tabLast))
            Next
            'last current element

            If results.Count > col5 Then
                ' The continued block repeats every row of the first block for results from index
                ' 5 onward.
                pf.OutTextRow()
                'Ausgabe von eimem Perimeter als Test
                pf.OutTextRowf(g, $"{B(BondVerification.CaluclatedPerimeter)}   </bold/({BondVerification.Continued})/>")

                pf.OutTextRowf(g, $"{V("l", "u")}{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).lu.Value(am), CType(am, MeasurementUnit), False, "")
                    ' Columns restart at the first position by subtracting col5. For example,
                    ' results 5 and 6 print at 35 and 55. This block has no column limit, so every
                    ' remaining result is laid out in one row.
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("u", String.Empty)}{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).u.Value(am), CType(am, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("A", "u")}{T($"({CType(Surface.m2, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).Au.Value(Surface.m2), CType(Surface.m2, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRow()
                pf.OutTextRowf(g, B(BondVerification.ActionEffect))
                pf.OutTextRowf(g, $"{V("v", "Ed")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).ved.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("v", "Ed")}/{V("v", "Rd,max")}{T($"(%)", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = F(results(i).ved.Value(vm) / results(i).vrd_max.Value(vm) * 100, "0.00")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next


                pf.OutTextRow()
                pf.OutTextRowf(g, B(BondVerification.Resistance))
                pf.OutTextRowf(g, $"{V("v", "Rd,c")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).vRd_c.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("v", "Rd,max")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).vrd_max.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("v", "Rd,sy,HDB")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).vRd_sy_HDB.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V("v", "Rd,sy,MT")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).vRd_sy_MT.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRowf(g, $"{V($"{InputRessource.Required} v", "Rd,sy,ZT")}{T($"({CType(vm, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = V(results(i).req_vRd_sy_ZT.Value(vm), CType(vm, MeasurementUnit), False, "")
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next

                pf.OutTextRow()
                pf.OutTextRowf(g, B(BondVerification.MaxGTS))
                pf.OutTextRowf(g, $" s</bot/ZT/>{T($"({CType(am, MeasurementUnit).Symbol})", tabWidth)}", False)
                For i As Integer = col5 To results.Count - 1
                    s = B(V(results(i).req_Distance_ZT.Value(am), CType(am, MeasurementUnit), False, ""))
                    tabItem = tab + tabWidth + tabMargin * (i - col5)
                    pf.OutTextRowf(g, T(s, tabItem), (i = results.Count - 1))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Print place mentioned on equation 6-13 for 12 degree sheet steel  
    ''' </summary>
    Protected Sub PrintComment133212(ByRef g As Graphics)
        ' The note is printed only for slabs other than ground slabs and for unit cases 7, 8
        ' and 9.
        If Pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate Then Return

        Select Case Pos.Common.UnitCase
            Case 1, 2, 3, 4, 5, 6
                Return
            Case 7, 8, 9
            Case Else
                Return
        End Select


        Dim reg As PageFrame = PageFrame
        reg.OutTextRow()
        reg.OutTextRow(g, InputRessource.Comment133212)
        ' The area is VEd in newtons divided by 700, then by 100, and printed with one decimal.
        ' For example, VEd = 210,000 N gives 210000 / 700 = 300, then 3.0 cm².
        reg.OutTextRowf(g, $"A</bot/s/> = V</bot/Ed/>/({1.4:0.0} {CDot} f</bot/yk/>) = {Pos.Loads.StaticLoad.VEd(Pointload.N) / 700 / 100:0.0} cm²")
    End Sub

	''' <summary>
	''' Print topics and values as errors and warnings found in the calculation process
	''' </summary>
	Protected Overridable Sub PrintErrors(ByRef g As Graphics, results As ICalculationErrorResult)
	End Sub
#End Region


#Region "public Methods"

	''' <summary>
	''' Print text in the blank graphic
	''' </summary>
	Public Overridable Sub PrintGraphicInfoText(g As Graphics, Page As Integer) Implements ISpecificPrinting.PrintGraphicInfoText
    End Sub

#End Region


End Class
