' Builds the outlines of offset perimeters around a column of size m_A by m_B centred at the
' origin and stores each one by ID in the shared perimeter service list. A public SetUiPerimeter
' overload copies the column dimensions and case number from the design code calculation into
' fields. It finds or creates the perimeter with the requested ID and hands it to one
' SetUcritPerimeter_CaseN method. That method resizes the line and arc lists and places each
' element at distance ls from the column faces, then rotates or mirrors the outline according to
' the slab edge flags. The finished Gross outline is cloned into Net, and each opening then cuts
' the segments inside its shadow wedge out of Net.
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Perimeter.Contracts
Imports SOLRITO.Project
Imports SellaVia.Clipping
Imports SellaVia.Math
Imports SellaVia.Measurement

''' <summary>
''' The case methods are Overridable, so a derived class can replace the shape of one case and keep
''' the list handling, the dispatch and the opening cuts. Every case method reads the m_* dimension
''' fields, so those fields must be filled by SetUiPerimeter or SetUiPerimeter1 before any case
''' method runs.
''' </summary>
Public Class PerimeterCalculation
    Implements IPerimeterCalculationWithInit

#Region "Fields"
    ''' <summary>
    ''' Supplies GetInnerPerimeterType and OuterPerimeterType to the NoSides and one-sided
    ''' fallbacks. It stays Nothing if the product was neither 0 nor 1 on every selection so far,
    ''' and SetUiPerimeter then returns without building anything.
    ''' </summary>
    Protected m_ValuesForCalculationOfPerimeter As IValuesForCalculationOfPerimeter
    ''' <summary>
    ''' Source of the column dimensions, the blade flags, UnitCase and the kernel service that
    ''' resolves PL. Init can replace it after construction.
    ''' </summary>
    Protected m_designCodeCalculation As DesignCodeMethodBase
    ''' <summary>
    ''' Owns PerimeterList, the list shared with the rest of the program. Perimeters are looked up
    ''' in it by ID and updated in place.
    ''' </summary>
    Protected m_PerimeterService As IPerimeterService = Nothing

    ''' <summary>
    ''' Copied from the design code calculation on each build. It chooses between the plain
    ''' four-sided loop and the split-side loop in Case1, and between the circle-based and blade
    ''' layouts in Case10.
    ''' </summary>
    Protected m_IsBladeColumn As Boolean
    ''' <summary>
    ''' Column width along x. Case5 through Case8 also use it as the size in y, so m_B plays no part
    ''' in those shapes.
    ''' </summary>
    Protected m_A As Double
    Protected m_B As Double
    ''' <summary>
    ''' Extra length added to the left end of the bottom and top lines when SetLine is called with
    ''' inclusiveDistanceFromEdge. Case6, Case6Edge_Y and Case7 also use it for side lengths.
    ''' </summary>
    Protected m_c As Double
    ''' <summary>
    ''' Extra length added to the upper end of the left and right lines when SetLine is called with
    ''' inclusiveDistanceFromEdge. Case6, Case6Edge_X and Case7 also use it for side lengths.
    ''' </summary>
    Protected m_e As Double
    ''' <summary>
    ''' When True, the bottom and top sides are drawn as two pieces of length m_a1 / 2, one at each
    ''' end of the side, and the middle is left open.
    ''' </summary>
    Protected m_aIsBladeColumn As Boolean
    Protected m_bIsBladeColumn As Boolean
    ''' <summary>
    ''' Case number copied from UnitCase. Only SetUiPerimeter dispatches on it. SetUiPerimeter1
    ''' updates it but dispatches on its own unitCase argument.
    ''' </summary>
    Protected m_Fall As Integer
    ''' <summary>
    ''' Together with m_b1, the total length of the two end pieces on a split side. Case10 uses it
    ''' as the outer length of its blade layout instead.
    ''' </summary>
    Protected m_a1 As Double
    Protected m_b1 As Double
    ''' <summary>
    ''' Cache behind PL. It is filled on first access and never cleared, so a later Init does not
    ''' resolve it again.
    ''' </summary>
    Private _PL As clsSOLRITO_Platte
    Protected m_serviceContainer As IApplicationService
    Private m_CalculationService As ICalculationService

#End Region  'Fields

#Region "Constructors"
    ''' <summary>
    ''' Order matters here: the calculation service and the design code calculation must both be set
    ''' before SetValuesForCalculationOfPerimeter, because Product 0 copies m_designCodeCalculation
    ''' and Product 1 reads m_CalculationService.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal designCodeCalculation As DesignCodeMethodBase)

        Me.m_serviceContainer = serviceContainer

        ' Must be set before SetValuesForCalculationOfPerimeter, which reads
        ' PririraCalculationStrategy for Product 1.
        m_CalculationService = m_serviceContainer.GetService(Of ICalculationService)()

        ' Product 0 copies this reference into m_ValuesForCalculationOfPerimeter, so it has to be
        ' set before that selection runs.
        m_designCodeCalculation = designCodeCalculation

        SetValuesForCalculationOfPerimeter()

        ' Resolved from the design code calculation's own container, not from serviceContainer.
        m_PerimeterService = designCodeCalculation.ServiceContainer.GetService(Of IPerimeterService)
        ' Each new instance starts with an empty shared list, so perimeters built by an earlier
        ' instance are dropped and get recreated by ID on the next SetUiPerimeter call.
        m_PerimeterService.PerimeterList.Clear()

    End Sub
#End Region  'Constructors

#Region "Properties (involved)"


    ''' <summary>
    ''' Provides the Rand_Links, Rand_Rechts and Rand_Unten flags that decide how the finished
    ''' outlines are rotated or mirrored. It is resolved lazily through the kernel service of
    ''' whatever design code calculation is current at the first access.
    ''' </summary>
    Protected ReadOnly Property PL As clsSOLRITO_Platte
        Get
            ' After the first call, the cached instance is returned even if
            ' m_designCodeCalculation has since been replaced.
            If _PL Is Nothing Then
                _PL = m_designCodeCalculation.CalculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            End If
            Return _PL
        End Get
    End Property

    ''' <summary>
    ''' Reports the value copied during the last SetUiPerimeter or SetUiPerimeter1 call, and False
    ''' before any build.
    ''' </summary>
    Public ReadOnly Property aIsBladeColumn As Boolean Implements IPerimeterCalculation.aIsBladeColumn
        Get
            Return m_aIsBladeColumn
        End Get
    End Property

    Public ReadOnly Property bIsBladeColumn As Boolean Implements IPerimeterCalculation.bIsBladeColumn
        Get
            Return m_bIsBladeColumn
        End Get
    End Property

#End Region  'Properties (involved)

#Region "Methods (involved)"
    ''' <summary>
    ''' Replaces the design code calculation and picks the value source again. It neither clears
    ''' PerimeterList nor rebuilds any perimeter, so a SetUiPerimeter call is needed for the new
    ''' values to take effect.
    ''' </summary>
    Public Sub Init(ByVal designCodeCalculation As DesignCodeMethodBase) Implements IPerimeterCalculationWithInit.Init
        m_designCodeCalculation = designCodeCalculation
        SetValuesForCalculationOfPerimeter()
    End Sub

    ''' <summary>
    ''' The product is read from the current view model on every call, so calling this again after
    ''' the model changes can switch the source between the design code calculation and the Pririra
    ''' strategy.
    ''' </summary>
    Protected Sub SetValuesForCalculationOfPerimeter()
        ' Product 0 takes the values from the design code calculation, and Product 1 from the
        ' Pririra strategy. Any other value leaves the previous source in place.
        Select Case CType(m_serviceContainer.GetService(Of IViewController).Model, HDBPosition).Common.Product
            ' The design code calculation serves as its own perimeter type source here.
            Case 0
                m_ValuesForCalculationOfPerimeter = m_designCodeCalculation
            Case 1
                m_ValuesForCalculationOfPerimeter = m_CalculationService.PririraCalculationStrategy
        End Select
    End Sub

    ''' <summary>
    ''' Makes LineList hold exactly lineCount entries and ArcList exactly arcCount entries. Missing
    ''' entries are appended as new default elements, and surplus entries are removed from the
    ''' front, so the callers always overwrite every index they use. For example, 6 lines with
    ''' lineCount 4 gives n = -2, which removes items 0 and 1.
    ''' </summary>
    Protected Sub SetPerimeterElementsCount(ByVal la As IPerimeterLineArcs, ByVal lineCount As Integer, ByVal arcCount As Integer)
        'Linien
        Dim n As Integer = lineCount - la.LineList.Count
        ' n = 0 matches neither branch, so the existing elements are kept and only repositioned by
        ' the caller.
        Select Case n
            Case Is > 0
                For i As Integer = 1 To n
                    la.LineList.Add(New PerimeterLine)
                Next
            Case Is < 0
                la.LineList.RemoveRange(0, -n)
        End Select

        'Bögen
        n = arcCount - la.ArcList.Count

        Select Case n
            Case Is > 0
                For i As Integer = 1 To n
                    la.ArcList.Add(New PerimeterArc)
                Next
            Case Is < 0
                la.ArcList.RemoveRange(0, -n)
        End Select

    End Sub

    ''' <summary>
    ''' Sets an arc of radius ls centred on the column corner picked by the side flags, covering the
    ''' 90° quadrant that faces away from the column. The Right bit is tested before Left and Bottom
    ''' before Top, so for example Right Or Bottom gives centre (m_A / 2, -m_B / 2) and angles -90
    ''' to 0. A value with neither the Right nor the Left bit leaves the arc unchanged.
    ''' </summary>
    Protected Sub SetQuarterCircle(ByVal side As ColumnSide, ByVal ls As Double, ByVal periArc As IPerimeterArc)
        Dim pa As PerimeterArc = periArc
        ' The flag is tested with a bitwise And, so combined ColumnSide values work here, unlike
        ' in SetLine.
        If (side And ColumnSide.Right) <> 0& Then
            If (side And ColumnSide.Bottom) <> 0& Then
                pa.SetValues(0.0, 0.0, ls, -90.0, 0.0)
                pa.Translate(m_A / 2.0, -m_B / 2.0)
            Else
                pa.SetValues(0.0, 0.0, ls, 0.0, 90.0)
                pa.Translate(m_A / 2.0, m_B / 2.0)
            End If
        ElseIf (side And ColumnSide.Left) <> 0& Then
            If (side And ColumnSide.Bottom) <> 0& Then
                pa.SetValues(0.0, 0.0, ls, 180.0, 270.0)
                pa.Translate(-m_A / 2.0, -m_B / 2.0)
            Else
                pa.SetValues(0.0, 0.0, ls, 90.0, 180.0)
                pa.Translate(-m_A / 2.0, m_B / 2.0)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Places a side of exactly the column length, with no extension past the corner.
    ''' </summary>
    Protected Sub SetLine(ByVal side As ColumnSide, ByVal ls As Double, ByVal periLine As IPerimeterLine)
        SetLine(side, ls, periLine, False)
    End Sub

    ''' <summary>
    ''' Places a straight side parallel to one column face at distance ls. Bottom and top are built
    ''' along x from 0 to m_A and shifted to span -m_A / 2 to m_A / 2. Left and right are built the
    ''' same way with length m_B, shifted so that they start at y = -m_B / 2, then turned 90° about
    ''' that start point. Side is matched by Select Case, so a combined flag value matches no case
    ''' and leaves the line as it was.
    ''' </summary>
    Protected Overridable Sub SetLine(ByVal side As ColumnSide, ByVal ls As Double, ByVal periLine As IPerimeterLine, ByVal inclusiveDistanceFromEdge As Boolean)
        Dim pLine As PerimeterLine = periLine

        Select Case side
            Case ColumnSide.Bottom

                ' The line starts at -m_c instead of 0, so after the shift it runs from -m_A / 2 -
                ' m_c to m_A / 2, reaching past the left corner by m_c.
                If inclusiveDistanceFromEdge Then
                    pLine.SetValues(-m_c, 0.0, m_A, 0.0)
                Else
                    pLine.SetValues(0.0, 0.0, m_A, 0.0)
                End If

                ' Example with m_A = 400, m_B = 300 and ls = 200: the bottom line runs from (-200,
                ' -350) to (200, -350).
                pLine.Translate(-m_A / 2.0, -m_B / 2.0 - ls)

            Case ColumnSide.Top

                If inclusiveDistanceFromEdge Then
                    pLine.SetValues(-m_c, 0.0, m_A, 0.0)
                Else
                    pLine.SetValues(0.0, 0.0, m_A, 0.0)
                End If

                pLine.Translate(-m_A / 2.0, +m_B / 2.0 + ls)

            Case ColumnSide.Left

                ' The line is m_e longer, and after the rotation the extra length sits beyond the
                ' upper corner.
                If inclusiveDistanceFromEdge Then
                    pLine.SetValues(0.0, 0.0, m_B + m_e, 0.0)
                Else
                    pLine.SetValues(0.0, 0.0, m_B, 0.0)
                End If

                ' Both x and y are shifted first, so the 90° turn about the start point keeps the
                ' line on the x = -(m_A / 2 + ls) side.
                pLine.Translate(-m_A / 2.0 - ls, -m_B / 2.0)
                pLine.RotateAt(90.0, pLine.StartPoint)
            Case ColumnSide.Right

                If inclusiveDistanceFromEdge Then
                    pLine.SetValues(0.0, 0.0, m_B + m_e, 0.0)
                Else
                    pLine.SetValues(0.0, 0.0, m_B, 0.0)
                End If

                pLine.Translate(+m_A / 2.0 + ls, -m_B / 2.0)
                pLine.RotateAt(90.0, pLine.StartPoint)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the closed loop around all four sides: four corner arcs from SetQuarterCircle plus
    ''' straight sides. With a split side, each side is replaced by two end pieces. The line count
    ''' is 8 when both sides are split, 6 when one is and 4 when neither is, so each LineList index
    ''' used below exists.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case1(ByVal ls As Double, ByVal u As IPerimeter)
        ' The count depends on the per-side flags, while the path taken below depends on
        ' m_IsBladeColumn, so both must agree for every allocated line to be positioned.
        If m_aIsBladeColumn And m_bIsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 8, 4)
        ElseIf m_aIsBladeColumn Or m_bIsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 6, 4)
        Else
            SetPerimeterElementsCount(u.Gross, 4, 4)
        End If
        ' Arcs are stored counterclockwise from the bottom-right corner.
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList.Item(0))
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Top, ls, u.Gross.ArcList.Item(1))
        SetQuarterCircle(ColumnSide.Left Or ColumnSide.Top, ls, u.Gross.ArcList.Item(2))
        SetQuarterCircle(ColumnSide.Left Or ColumnSide.Bottom, ls, u.Gross.ArcList.Item(3))

        ' Without the blade flag the four full-length sides go to LineList indices 0 to 3, in the
        ' order bottom, top, left, right.
        If Not m_IsBladeColumn Then
            SetLine(ColumnSide.Bottom, ls, u.Gross.LineList.Item(0))
            SetLine(ColumnSide.Top, ls, u.Gross.LineList.Item(1))
            SetLine(ColumnSide.Left, ls, u.Gross.LineList.Item(2))
            SetLine(ColumnSide.Right, ls, u.Gross.LineList.Item(3))
            Return
        End If

        ' j walks through LineList in order: the bottom and top pieces come first, then the left
        ' and right pieces.
        Dim j As Integer = 0
        Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
        ' Example with m_A = 1000 and m_a1 = 300: the bottom pieces run from x = -500 to -350 and
        ' from 350 to 500, leaving the middle 700 open, and the top pieces repeat this at y = m_B
        ' / 2 + ls.
        If m_aIsBladeColumn Then
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0, -m_B / 2.0 - ls)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate((m_A - m_a1) / 2.0, -m_B / 2.0 - ls)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0, +m_B / 2.0 + ls)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate((m_A - m_a1) / 2.0, +m_B / 2.0 + ls)
        Else
            pLine.SetValues(0.0, 0.0, m_A, 0.0)
            pLine.Translate(-m_A / 2.0, -m_B / 2.0 - ls)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_A, 0.0)
            pLine.Translate(-m_A / 2.0, +m_B / 2.0 + ls)
        End If

        ' The left and right sides are split the same way with m_b1. The pieces rise from -m_B / 2
        ' and from (m_B - m_b1) / 2, so each ends at a corner.
        If m_bIsBladeColumn Then
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0 - ls, -m_B / 2.0)
            pLine.RotateAt(90.0, pLine.StartPoint)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0 - ls, +(m_B - m_b1) / 2.0)
            pLine.RotateAt(90.0, pLine.StartPoint)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine.Translate(+m_A / 2.0 + ls, -m_B / 2.0)
            pLine.RotateAt(90.0, pLine.StartPoint)
            j += 1
            pLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine.Translate(+m_A / 2.0 + ls, +(m_B - m_b1) / 2.0)
            pLine.RotateAt(90.0, pLine.StartPoint)
            ' Returns early so that the full-length sides below are not also written.
            Return
        End If
        ' Neither side in y is split, so the full-length left and right sides go to the next two
        ' indices.
        j += 1
        pLine = u.Gross.LineList.Item(j)
        pLine.SetValues(0.0, 0.0, m_B, 0.0)
        pLine.Translate(-m_A / 2.0 - ls, -m_B / 2.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        j += 1
        pLine = u.Gross.LineList.Item(j)
        pLine.SetValues(0.0, 0.0, m_B, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, -m_B / 2.0)
        pLine.RotateAt(90.0, pLine.StartPoint)

    End Sub

    ''' <summary>
    ''' Passes affin = False, so the NoSides fallback to Case1 applies.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case2(ByVal ls As Double, ByVal u As IPerimeter)
        SetUcritPerimeter_Case2(ls, u, False)
    End Sub
    ''' <summary>
    ''' Builds an outline open at the top: the bottom side with both bottom corner arcs, plus left
    ''' and right sides that run m_e past the upper corners. If the slab edge flag Rand_Unten is
    ''' set, the whole outline is turned 180° about the origin, so the open side faces down instead.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case2(ByVal ls As Double, ByVal u As IPerimeter, ByVal affin As Boolean)
        ' VB gives And higher precedence than Or, so this reads as ((ID is not "ua" and the inner
        ' type is NoSides) or (ID is "ua" and the outer type is NoSides)) and ID is not "uGTS".
        ' The non-short-circuit And and Or also call both type getters every time.
        If (Not affin AndAlso (u.ID <> "ua" And m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType() = PerimeterType.NoSides Or u.ID = "ua" And m_ValuesForCalculationOfPerimeter.OuterPerimeterType = PerimeterType.NoSides) And u.ID <> "uGTS") Then
            SetUcritPerimeter_Case1(ls, u)
            Return
        End If

        ' Four lines when the bottom is split into two pieces, otherwise three. The two arcs are
        ' needed in both cases.
        If m_aIsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 4, 2)
        Else
            SetPerimeterElementsCount(u.Gross, 3, 2)
        End If

        ' Arc 0 is the bottom-right corner and arc 1 the bottom-left corner. The top corners get
        ' no arcs because that side stays open.
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList(0))
        SetQuarterCircle(ColumnSide.Left Or ColumnSide.Bottom, ls, u.Gross.ArcList(1))

        ' The bottom side takes index 0, or indices 0 and 1 when split, and the two sides in y
        ' follow it.
        Dim j As Integer = 0
        If m_aIsBladeColumn Then
            Dim pLine As PerimeterLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0, -m_B / 2.0 - ls)
            j += 1
            Dim pLine1 As PerimeterLine = u.Gross.LineList.Item(j)
            pLine1.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine1.Translate((m_A - m_a1) / 2.0, -m_B / 2.0 - ls)
        Else
            SetLine(ColumnSide.Bottom, ls, u.Gross.LineList.Item(j))
        End If
        j += 1
        ' These are the inclusive SetLine calls, so both sides reach m_e past the top corners
        ' toward the open edge.
        SetLine(ColumnSide.Left, ls, u.Gross.LineList.Item(j), True)
        j += 1
        SetLine(ColumnSide.Right, ls, u.Gross.LineList.Item(j), True)

        ' The flip is applied only when the collection implements ITransform. Otherwise the
        ' outline keeps its open side at the top.
        If (PL.Rand_Unten) AndAlso TypeOf u.Gross Is ITransform Then
            CType(u.Gross, ITransform).RotateAt(180.0, New PointD())
        End If
    End Sub

    ''' <summary>
    ''' Passes affin = False, so the NoSides fallback to Case1 applies.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case3(ByVal ls As Double, ByVal u As IPerimeter)
        SetUcritPerimeter_Case3(ls, u, False)
    End Sub
    ''' <summary>
    ''' Mirror of Case2 about the diagonal: the right side with both right corner arcs, and bottom
    ''' and top lines that run m_c past the left corners, leaving the left side open. With
    ''' Rand_Rechts the outline is turned 180° about the origin, so the open side faces right.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case3(ByVal ls As Double, ByVal u As IPerimeter, ByVal affin As Boolean)
        If (Not affin AndAlso (u.ID <> "ua" And m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType() = PerimeterType.NoSides Or u.ID = "ua" And m_ValuesForCalculationOfPerimeter.OuterPerimeterType = PerimeterType.NoSides) And u.ID <> "uGTS") Then
            SetUcritPerimeter_Case1(ls, u)
            Return
        End If

        ' Four lines when the right side is split into two pieces, otherwise three.
        If m_bIsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 4, 2)
        Else
            SetPerimeterElementsCount(u.Gross, 3, 2)
        End If

        ' Arc 0 is the bottom-right corner and arc 1 the top-right corner.
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList(0))
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Top, ls, u.Gross.ArcList(1))

        Dim j As Integer = 0
        ' The right side is split into two pieces of length m_b1 / 2, rising from -m_B / 2 and
        ' from (m_B - m_b1) / 2, at x = m_A / 2 + ls.
        If m_bIsBladeColumn Then
            Dim pLine1 As PerimeterLine = u.Gross.LineList.Item(j)
            pLine1 = u.Gross.LineList.Item(j)
            pLine1.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine1.Translate(+m_A / 2.0 + ls, -m_B / 2.0)
            pLine1.RotateAt(90.0, pLine1.StartPoint)
            j += 1
            pLine1 = u.Gross.LineList.Item(j)
            pLine1.SetValues(0.0, 0.0, m_b1 / 2.0, 0.0)
            pLine1.Translate(+m_A / 2.0 + ls, +(m_B - m_b1) / 2.0)
            pLine1.RotateAt(90.0, pLine1.StartPoint)
        Else
            SetLine(ColumnSide.Right, ls, u.Gross.LineList.Item(j))
        End If
        j += 1
        ' Inclusive calls, so the bottom and top lines both reach m_c past the left corners.
        SetLine(ColumnSide.Bottom, ls, u.Gross.LineList.Item(j), True)
        j += 1
        SetLine(ColumnSide.Top, ls, u.Gross.LineList.Item(j), True)

        ' Only a right edge triggers the flip, so with no edge flag set the open side stays on the
        ' left.
        If (PL.Rand_Rechts) AndAlso TypeOf u.Gross Is ITransform Then
            CType(u.Gross, ITransform).RotateAt(180.0, New PointD())
        End If
    End Sub

    ''' <summary>
    ''' Passes affin = False, so the type-based dispatch below runs.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case4(ByVal ls As Double, ByVal u As IPerimeter)
        SetUcritPerimeter_Case4(ls, u, False)
    End Sub
    ''' <summary>
    ''' Builds an L-shaped outline around the bottom-right corner: one quarter arc, a bottom line
    ''' reaching m_c past the left corner and a right line reaching m_e past the top corner. Without
    ''' affin, the NoSides, top/bottom and right/left inner types are first sent to Case1, Case2 and
    ''' Case3.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case4(ByVal ls As Double, ByVal u As IPerimeter, ByVal affin As Boolean)
        ' With affin, the type checks are skipped and the corner shape is always built.
        If Not affin Then
            ' Same precedence and full evaluation as in Case2.
            If (u.ID <> "ua" And m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType() = PerimeterType.NoSides Or u.ID = "ua" And m_ValuesForCalculationOfPerimeter.OuterPerimeterType = PerimeterType.NoSides) And u.ID <> "uGTS" Then
                SetUcritPerimeter_Case1(ls, u)
                Return
            ElseIf m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType() = PerimeterType.SingleSide_Top_Bottom Then 'Einseitig Query

                ' Called without affin, so Case2 runs its own NoSides check again.
                SetUcritPerimeter_Case2(ls, u)
                Return
            ElseIf m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType() = PerimeterType.SingleSide_Right_Left Then 'Einseitig Query

                SetUcritPerimeter_Case3(ls, u)
                Return
            Else
                'Einseitig zur Symmetrieebene, Schnitt 5.5.2.1, 2.
            End If
        End If

        ' Two lines and one arc: the corner shape has exactly one rounded corner.
        SetPerimeterElementsCount(u.Gross, 2, 1)

        ' The outline is built for the bottom-right corner first and moved to the actual corner by
        ' mirroring below.
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList(0))
        Dim j As Integer = 0

        ' Both sides use the inclusive form, so the L opens toward the top and the left.
        SetLine(ColumnSide.Bottom, ls, u.Gross.LineList.Item(j), True)
        j += 1

        SetLine(ColumnSide.Right, ls, u.Gross.LineList.Item(j), True)

        If Not TypeOf u.Gross Is ITransform Then
            Return
        End If

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)

        ' Both mirrors can apply: with Rand_Unten and Rand_Rechts both set, the L is mirrored
        ' about the 0° axis and then about the 90° axis, which ends at the top-left corner.
        If PL.Rand_Unten Then tr.Mirror(New PointD(), 0.0)
        If PL.Rand_Rechts Then tr.Mirror(New PointD(), 90.0)
    End Sub

    ''' <summary>
    ''' Builds a full circle of radius m_A / 2 + ls around the origin from two half arcs, with no
    ''' lines. Only m_A is used. For example, m_A = 400 and ls = 200 give a radius of 400.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case5(ByVal ls As Double, ByVal u As IPerimeter)
        SetPerimeterElementsCount(u.Gross, 0, 2)
        ' The first arc covers 0 to 180 and the second 180 to 360. Both share the centre at the
        ' origin.
        CType(u.Gross.ArcList(0), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 0, 180)
        CType(u.Gross.ArcList(1), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 180, 360)
    End Sub

    ''' <summary>
    ''' Passes affin = False, so the NoSides fallback to the full circle of Case5 applies.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case6(ByVal ls As Double, ByVal u As IPerimeter)
        SetUcritPerimeter_Case6(ls, u, False)
    End Sub
    ''' <summary>
    ''' Builds a U shape: the lower half circle of radius m_A / 2 + ls, plus two vertical sides at x
    ''' = ±(m_A / 2 + ls) rising from y = 0 for m_A / 2 + m. The result is then rotated according to
    ''' the inner perimeter type and the edge flags.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case6(ByVal ls As Double, ByVal u As IPerimeter, ByVal affin As Boolean)
        Dim perimeterType = m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType()
        ' Unlike Cases 2 to 4, the NoSides fallback here is the circle of Case5 rather than the
        ' rectangular loop.
        If (Not affin AndAlso (u.ID <> "ua" And perimeterType = PerimeterType.NoSides Or u.ID = "ua" And m_ValuesForCalculationOfPerimeter.OuterPerimeterType = PerimeterType.NoSides) And u.ID <> "uGTS") Then
            SetUcritPerimeter_Case5(ls, u)
            Return
        End If

        SetPerimeterElementsCount(u.Gross, 2, 1)

        CType(u.Gross.ArcList(0), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 180, 360)

        ' The side length defaults to the m_e extension and switches to m_c when the inner type
        ' has bit value 4 set.
        Dim m = m_e
        ' The enum value is converted to Boolean, so any nonzero result of the And counts as True.
        If perimeterType And CType(4, PerimeterType) Then m = m_c

        ' Example with m_A = 400, ls = 200 and m = 100: the left line runs from (-400, 0) up to
        ' (-400, 300), and the right line mirrors it at x = 400.
        Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(-m_A / 2.0 - ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        pLine = u.Gross.LineList.Item(1)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        ' Without ITransform the U stays open toward the top.
        If Not TypeOf u.Gross Is ITransform Then Return

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)
        'If transformation is available or necessary
        If perimeterType = PerimeterType.DoubleSideAllSides_Left Then
            ' The rotations add up, so with Rand_Links and Rand_Unten both set the outline ends up
            ' turned by 270°.
            If PL.Rand_Links Then tr.Rotate(90.0)
            If PL.Rand_Unten Then tr.Rotate(180.0)
            If PL.Rand_Rechts Then tr.Rotate(270.0)
        ElseIf perimeterType And CType(2, PerimeterType) Then
            ' Only a bottom edge turns this variant, which flips the opening downward.
            If PL.Rand_Unten Then tr.Rotate(180.0)
        Else
            ' The remaining types turn the U toward a left or right edge only.
            If PL.Rand_Links Then tr.Rotate(90.0)
            If PL.Rand_Rechts Then tr.Rotate(270.0)
        End If
    End Sub
    ''' <summary>
    ''' Same U shape as Case6 with the m_e side length. It skips the NoSides and type checks and
    ''' reacts only to Rand_Unten, flipping 180°.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case6Edge_X(ByVal ls As Double, ByVal u As IPerimeter)
        SetPerimeterElementsCount(u.Gross, 2, 1)
        CType(u.Gross.ArcList(0), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 180, 360)

        ' Fixed to m_e here, where Case6 decides from the type bits.
        Dim m = m_e
        Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(-m_A / 2.0 - ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        pLine = u.Gross.LineList.Item(1)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        If Not TypeOf u.Gross Is ITransform Then Return

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)
        If PL.Rand_Unten Then tr.Rotate(180.0)
    End Sub

    ''' <summary>
    ''' Same U shape as Case6 with the m_c side length. It skips the type checks and turns by 90°
    ''' for a left edge and by 270° for a right edge.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case6Edge_Y(ByVal ls As Double, ByVal u As IPerimeter)
        SetPerimeterElementsCount(u.Gross, 2, 1)
        CType(u.Gross.ArcList(0), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 180, 360)

        ' Fixed to m_c here.
        Dim m = m_c
        Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(-m_A / 2.0 - ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        pLine = u.Gross.LineList.Item(1)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)
        If Not TypeOf u.Gross Is ITransform Then Return

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)
        ' With both the left and the right flag set, the turns add up to 360°.
        If PL.Rand_Links Then tr.Rotate(90.0)
        If PL.Rand_Rechts Then tr.Rotate(270.0)
    End Sub

    ''' <summary>
    ''' Passes affin = False, so the NoSides and double-sided fallbacks apply.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case7(ByVal ls As Double, ByVal u As IPerimeter)
        SetUcritPerimeter_Case7(ls, u, False)
    End Sub
    ''' <summary>
    ''' Builds a quarter-circle corner shape around the origin. The arc covers 270 to 360 with
    ''' radius m_A / 2 + ls, and two straight lines run from its ends toward the top and the left.
    ''' The outline is then mirrored to the corner given by the edge flags, as in Case4.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case7(ByVal ls As Double, ByVal u As IPerimeter, ByVal affin As Boolean)
        Dim pLine As PerimeterLine

        'zweiseitig zur Symmetrieebene, Schnitt 5.5.2.1, 2.
        If Not affin Then
            ' Read once and reused by both checks below.
            Dim perimeterType = m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType()
            If (u.ID <> "ua" And perimeterType = PerimeterType.NoSides Or u.ID = "ua" And m_ValuesForCalculationOfPerimeter.OuterPerimeterType = PerimeterType.NoSides) And u.ID <> "uGTS" Then
                SetUcritPerimeter_Case5(ls, u)
                Return
            ElseIf perimeterType And PerimeterType.DoubleSideAllSides_Left Then
                ' Any inner type sharing a bit with DoubleSideAllSides_Left is handed to the U
                ' shape of Case6, which runs its own checks without affin.
                SetUcritPerimeter_Case6(ls, u)
                Return
            End If
        End If

        ' Two lines and one arc for the single rounded corner.
        SetPerimeterElementsCount(u.Gross, 2, 1)

        ' The lower-right quarter, so its ends sit at (m_A / 2 + ls, 0) and (0, -(m_A / 2 + ls)).
        CType(u.Gross.ArcList(0), PerimeterArc).SetValues(0, 0, m_A / 2 + ls, 270, 360)

        ' Vertical line rising from the arc's upper end at x = m_A / 2 + ls, with length m_A / 2 +
        ' m_e.
        pLine = u.Gross.LineList(0)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m_e, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, 0.0)
        pLine.RotateAt(90.0, pLine.StartPoint)

        ' Horizontal line at y = -(m_A / 2 + ls) from x = -m_A / 2 - m_c to x = 0, ending where
        ' the arc starts. For example, m_A = 400, ls = 200 and m_c = 100 give a line from -300 to
        ' 0 at y = -400.
        pLine = u.Gross.LineList(1)
        pLine.SetValues(0.0, 0.0, m_A / 2.0 + m_c, 0.0)
        pLine.Translate(-m_A / 2.0 - m_c, -m_A / 2.0 - ls)
        ' A 0° rotation leaves the line where it is.
        pLine.RotateAt(0.0, pLine.StartPoint)

        If Not TypeOf u.Gross Is ITransform Then Return

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)

        ' Same mirroring rule as Case4, so both mirrors apply when both flags are set.
        If PL.Rand_Unten Then tr.Mirror(New PointD(), 0.0)
        If PL.Rand_Rechts Then tr.Mirror(New PointD(), 90.0)

    End Sub

    ''' <summary>
    ''' Corner shape for a square of side m_A: a quarter arc of radius ls at the corner (m_A / 2,
    ''' -m_A / 2), a bottom line at y = -(m_A / 2 + ls) spanning the full width and a right line at
    ''' x = m_A / 2 + ls rising from -m_A / 2 to m_A / 2. It is then mirrored like Case4. m_B is not
    ''' used.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case8(ByVal ls As Double, ByVal u As IPerimeter)
        SetPerimeterElementsCount(u.Gross, 2, 1)
        Dim pLine As PerimeterLine
        Dim pa As PerimeterArc = u.Gross.ArcList(0)

        ' The arc runs from 270 to 360, so its ends meet the bottom line's right end and the right
        ' line's lower end.
        pa.SetValues(0.0, 0.0, ls, 270.0, 360.0)
        pa.Translate(m_A / 2.0, -m_A / 2.0)

        pLine = u.Gross.LineList(0)
        ' No extension by m_c or m_e, so both lines end at the column corners.
        pLine.SetValues(0.0, 0.0, m_A, 0.0)
        pLine.Translate(-m_A / 2.0, -m_A / 2.0 - ls)

        pLine = u.Gross.LineList(1)
        pLine.SetValues(0.0, 0.0, m_A, 0.0)
        pLine.Translate(+m_A / 2.0 + ls, -m_A / 2.0)
        pLine.RotateAt(90.0, pLine.StartPoint)

        If Not TypeOf u.Gross Is ITransform Then Return

        Dim tr As ITransform
        tr = CType(u.Gross, ITransform)

        If PL.Rand_Unten Then tr.Mirror(New PointD(), 0.0)
        If PL.Rand_Rechts Then tr.Mirror(New PointD(), 90.0)
    End Sub

    ''' <summary>
    ''' Builds the same outline as Case2, open at the top, but with no NoSides fallback and no m_e
    ''' extension. It then turns the outline about the origin: by 90° for a left edge, 180° for a
    ''' bottom edge and 270° for a right edge, adding up if several flags are set.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case9(ByVal ls As Double, ByVal u As IPerimeter)
        If m_aIsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 4, 2)
        Else
            SetPerimeterElementsCount(u.Gross, 3, 2)
        End If

        ' Arc 0 is the bottom-right corner and arc 1 the bottom-left corner. The open side has no
        ' arcs.
        SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList.Item(0))
        SetQuarterCircle(ColumnSide.Left Or ColumnSide.Bottom, ls, u.Gross.ArcList.Item(1))

        Dim j As Integer = 0
        If m_aIsBladeColumn Then
            Dim pLine As PerimeterLine = u.Gross.LineList.Item(j)
            pLine.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine.Translate(-m_A / 2.0, -m_B / 2.0 - ls)
            j += 1
            Dim pLine1 As PerimeterLine = u.Gross.LineList.Item(j)
            pLine1.SetValues(0.0, 0.0, m_a1 / 2.0, 0.0)
            pLine1.Translate((m_A - m_a1) / 2.0, -m_B / 2.0 - ls)
        Else
            SetLine(ColumnSide.Bottom, ls, u.Gross.LineList.Item(j))
        End If
        j += 1
        ' Non-inclusive, so the sides in y end exactly at the upper corners.
        SetLine(ColumnSide.Left, ls, u.Gross.LineList.Item(j))
        j += 1
        SetLine(ColumnSide.Right, ls, u.Gross.LineList.Item(j))


        ' Without ITransform the outline keeps its open side at the top.
        If TypeOf u.Gross Is ITransform Then
            Dim tr As ITransform
            tr = CType(u.Gross, ITransform)

            ' RotateAt about the origin, where Case6 uses Rotate without a pivot.
            If PL.Rand_Links Then tr.RotateAt(90.0, New PointD())
            If PL.Rand_Unten Then tr.RotateAt(180.0, New PointD())
            If PL.Rand_Rechts Then tr.RotateAt(270.0, New PointD())
        End If
    End Sub

    ''' <summary>
    ''' Builds a rounded outline: a circle for a square column, otherwise a stadium made of two half
    ''' circles joined by straight lines. The stadium is built along x and turned 90° about the
    ''' origin when m_B &gt; m_A, so the long side follows the longer dimension.
    ''' </summary>
    Protected Overridable Sub SetUcritPerimeter_Case10(ByVal ls As Double, ByVal u As IPerimeter)
        Dim a_large As Double, b_large As Double, delta_h As Double
        ' Sizes closer than 0.001 count as equal and fall back to the circle of Case5.
        If Math.Abs(m_A - m_B) < 0.001 Then
            SetUcritPerimeter_Case5(ls, u)
            Return
        End If

        ' Example with m_A = 600, m_B = 400 and ls = 200: delta_h = 100 and r = 400. The arcs are
        ' centred at (100, 0) over -90 to 90 and at (-100, 0) over 90 to 270, and the lines run
        ' from x = -100 to 100 at y = ±400.
        If Not m_IsBladeColumn Then
            SetPerimeterElementsCount(u.Gross, 2, 2)
            a_large = m_A
            b_large = m_B
            ' Half the difference of the sides, which is the offset of each half circle's centre
            ' from the origin.
            delta_h = Math.Abs(m_A - m_B) / 2

            'Wenn b > a, dann a und b vertauschen
            If b_large > a_large Then
                ' After the swap, b_large holds the shorter side, which fixes the radius below.
                a_large = m_B
                b_large = m_A
            End If

            ' The radius measures ls from the shorter side.
            Dim r = b_large / 2 + ls

            ' Right half circle, spanning from -90 to 90.
            Dim pa As PerimeterArc = u.Gross.ArcList.Item(0)
            pa.SetValues(0.0, 0.0, r, -90.0, 90.0)
            pa.Translate(delta_h, 0.0)

            pa = u.Gross.ArcList.Item(1)
            pa.SetValues(0.0, 0.0, r, 90.0, 270.0)
            pa.Translate(-delta_h, 0.0)

            ' Top and bottom lines join the ends of the two half circles. Each has length 2 ·
            ' delta_h.
            Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
            pLine.SetValues(0.0, 0.0, 2.0 * delta_h, 0.0)
            pLine.Translate(-delta_h, +r)
            pLine = u.Gross.LineList.Item(1)
            pLine.SetValues(0.0, 0.0, 2.0 * delta_h, 0.0)
            pLine.Translate(-delta_h, -r)

            ' The pivot is the origin, which is also the centre of the stadium, so the shape stays
            ' centred.
            If m_B > m_A AndAlso TypeOf u.Gross Is ITransform Then
                CType(u.Gross, ITransform).RotateAt(90.0, New PointD())
            End If
        Else ' Einspringende Ecke
            ' Blade layout: the same two half circles, but each straight side is only drawn for
            ' deltaBladeColumn at its two ends, leaving the middle open.
            a_large = m_A
            b_large = m_B
            ' Piece length for the wide case. Example with m_A = 1000, m_B = 200 and m_a1 = 600:
            ' deltaBladeColumn = 200 and delta_h = 400, so the pieces span 200 to 400 and -400 to
            ' -200, leaving -200 to 200 open.
            Dim deltaBladeColumn As Double = (m_a1 - m_B) / 2
            delta_h = Math.Abs(m_A - m_B) / 2

            'Wenn b > a, dann a und b vertauschen
            If b_large > a_large Then
                a_large = m_B
                b_large = m_A
                ' When m_B is the larger side, the piece length comes from m_b1 and m_A instead.
                deltaBladeColumn = (m_b1 - m_A) / 2
            End If

            ' Same radius rule as the other branch, using the shorter side.
            Dim r = b_large / 2 + ls
            ' Fixed at four, so the guard below is always entered and four line entries are
            ' allocated.
            Dim anzahlRechtecke As Integer = 4
            SetPerimeterElementsCount(u.Gross, anzahlRechtecke, 2)

            Dim pa As PerimeterArc = u.Gross.ArcList.Item(0)
            Dim arcAngle = 180.0
            Dim startAngle = -1.0 * arcAngle / 2.0
            ' An arc of 180 starting at -90 reproduces the right half circle of the other branch.
            pa.SetValues(0.0, 0.0, r, startAngle, startAngle + arcAngle)
            pa.Translate(delta_h, 0.0)

            pa = u.Gross.ArcList.Item(1)
            startAngle = 180 - arcAngle / 2.0
            pa.SetValues(0.0, 0.0, r, startAngle, startAngle + arcAngle)
            pa.Translate(-delta_h, 0.0)

            ' Always True while the count stays four.
            If anzahlRechtecke > 0 Then
                Dim pLine As PerimeterLine = u.Gross.LineList.Item(0)
                ' The pieces at +r end at x = delta_h and start at x = -delta_h, meeting the half
                ' circle ends. Indices 2 and 3 repeat this at -r.
                pLine.SetValues(0.0, 0.0, deltaBladeColumn, 0.0)
                pLine.Translate(delta_h - deltaBladeColumn, r)
                pLine = u.Gross.LineList.Item(1)
                pLine.SetValues(0.0, 0.0, deltaBladeColumn, 0.0)
                pLine.Translate(-delta_h, r)
                pLine = u.Gross.LineList.Item(2)
                pLine.SetValues(0.0, 0.0, deltaBladeColumn, 0.0)
                pLine.Translate(delta_h - deltaBladeColumn, -r)
                pLine = u.Gross.LineList.Item(3)
                pLine.SetValues(0.0, 0.0, deltaBladeColumn, 0.0)
                pLine.Translate(-delta_h, -r)
            End If

            ' Same 90° turn as the other branch when m_B > m_A.
            If m_B > m_A AndAlso TypeOf u.Gross Is ITransform Then
                CType(u.Gross, ITransform).RotateAt(90.0, New PointD())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses affin = True, so each case builds its own shape with no NoSides fallback.
    ''' </summary>
    Public Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double) Implements IPerimeterCalculation.SetUiPerimeter
        SetUiPerimeter(id, ls, True)
    End Sub

    ''' <summary>
    ''' Builds the perimeter stored under the ID "ucrit" through the affin path.
    ''' </summary>
    Public Overridable Sub SetUcritPerimeter(ByVal ls As Double) Implements IPerimeterCalculation.SetUcritPerimeter
        SetUiPerimeter("ucrit", ls)
    End Sub

    ''' <summary>
    ''' Main build. It copies the column values into fields, finds or creates the perimeter with
    ''' this ID, builds Gross through the case picked by UnitCase, and then derives Net from it with
    ''' the openings cut out. With affin False, cases 2 to 4 fall back to the full loop of Case1,
    ''' and cases 6 and 7 to the circle of Case5.
    ''' </summary>
    Public Overridable Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal affin As Boolean) Implements IPerimeterCalculation.SetUiPerimeter
        ' Read before the check below, so it is refreshed even when the method returns early.
        m_IsBladeColumn = m_designCodeCalculation.IsBladeColumn


        ' Without a value source, nothing is built, the other fields keep their previous values
        ' and PerimeterList is not touched.
        If m_ValuesForCalculationOfPerimeter Is Nothing Then Return

        ' All later case methods read these copies and not the design code calculation itself.
        m_A = m_designCodeCalculation.a
        m_B = m_designCodeCalculation.b
        m_c = m_designCodeCalculation.c
        m_e = m_designCodeCalculation.e
        m_aIsBladeColumn = m_designCodeCalculation.aIsBladeColumn
        m_bIsBladeColumn = m_designCodeCalculation.bIsBladeColumn
        m_Fall = m_designCodeCalculation.UnitCase
        m_a1 = m_designCodeCalculation.a1
        m_b1 = m_designCodeCalculation.b1

        Dim u As IPerimeter = Nothing

        Dim ir = CType(Me.m_PerimeterService, IRefresh)

        ' The first perimeter whose ID matches is reused, so a later duplicate ID in the list is
        ' never updated.
        For i As Integer = 0 To m_PerimeterService.PerimeterList.Count - 1
            If m_PerimeterService.PerimeterList(i).ID = id Then
                u = m_PerimeterService.PerimeterList(i)
                Exit For
            End If
        Next

        ' A new perimeter is added only for an unknown ID. Its Gross is then filled by the case
        ' below.
        If u Is Nothing Then
            u = New Perimeter
            CType(u, Perimeter).ID = id
            m_PerimeterService.PerimeterList.Add(u)
        End If

        ' A case number outside 1 to 10 matches no branch, so Gross keeps whatever it held before
        ' and only the Net copy and the opening cuts run.
        Select Case m_Fall
            Case 1 'Sonderfall Pririradecke
                SetUcritPerimeter_Case1(ls, u)
            Case 2 'Sonderfall Pririradecke
                ' Only with affin does case 2 get the one-sided shape. Otherwise the full loop is
                ' built.
                If affin Then
                    SetUcritPerimeter_Case2(ls, u)
                Else
                    SetUcritPerimeter_Case1(ls, u)
                End If
            Case 3 'Sonderfall Pririradecke
                If affin Then
                    SetUcritPerimeter_Case3(ls, u)
                Else
                    SetUcritPerimeter_Case1(ls, u)
                End If
            Case 4
                If affin Then
                    SetUcritPerimeter_Case4(ls, u)
                Else
                    SetUcritPerimeter_Case1(ls, u)
                End If
            ' Case 5 is always the circle, whatever the value of affin.
            Case 5
                SetUcritPerimeter_Case5(ls, u)
            Case 6
                If affin Then
                    SetUcritPerimeter_Case6(ls, u)
                Else
                    SetUcritPerimeter_Case5(ls, u)
                End If
            Case 7
                If affin Then
                    SetUcritPerimeter_Case7(ls, u)
                Else
                    SetUcritPerimeter_Case5(ls, u)
                End If
            Case 8
                SetUcritPerimeter_Case8(ls, u)
            Case 9
                SetUcritPerimeter_Case9(ls, u)
            Case 10
                SetUcritPerimeter_Case10(ls, u)
        End Select

        ' Net is a clone, so the opening cuts below change only Net and leave Gross as the full
        ' outline.
        CType(u, Perimeter).Net = CType(CType(u.Gross, PerimeterLineArcs).Clone(), IPerimeterLineArcs)

        ' Must follow the cloning, because the opening cuts read and replace u.Net.
        AccountOpenings(ls, u)

        ' Refresh runs last, after both Gross and Net are final.
        CType(u, IRefresh).Refresh()
    End Sub

    ''' <summary>
    ''' Removes from each Net line the parts inside the shadow wedge of one opening. The wedge is a
    ''' five-point polygon: the origin, the two tangent directions scaled to a common length, and
    ''' those two tips pushed a further 2 · ls along the bisector. Each line is replaced by its
    ''' parts outside the polygon, and a line wholly inside drops out.
    ''' </summary>
    Private Shared Sub OpenningCutLines(ls As Double, u As IPerimeter, opening As Opening, nP1 As PointD, nP2 As PointD)
        Dim v1 As Vector2D = New Vector2D(nP1)
        Dim v2 As Vector2D = New Vector2D(nP2)
        v1.Normalize()
        v2.Normalize()
        ' The wedge length is twice the sum of the distance from the origin to the opening centre
        ' and the opening diagonal. Example with xs = 800, ys = 0, dx = 200 and dy = 100: 2 · (800
        ' + 223.6) = 2047.2.
        Dim length As Double = 2 * (Math.Sqrt((opening.xs(Linear.mm) ^ 2) + (opening.ys(Linear.mm) ^ 2)) + Math.Sqrt((opening.dx(Linear.mm) ^ 2) + (opening.dy(Linear.mm) ^ 2)))
        ' The length is never less than 2 · ls, which keeps a small or near opening's wedge from
        ' ending inside the perimeter.
        length = Math.Max(length, 2 * ls)
        v1 *= length
        v2 *= length
        ' The bisector direction is used to cap the wedge beyond both tips, so the polygon reaches
        ' further out along its centre line.
        Dim v3 As Vector2D = VectorGeo.BisectorsOfAnAngle(v1, v2)
        v3.Normalize()
        v3 *= 2 * ls
        Dim va As Vector2D = v1 + v3
        Dim vb As Vector2D = v2 + v3

        ' The polygon is in single precision PointF, so the coordinates are rounded to Single for
        ' the clipping.
        Dim punkte As List(Of PointF) = New List(Of PointF)()
        punkte.Add(New PointF(0, 0))
        punkte.Add(New PointF(v1.X, v1.Y))
        punkte.Add(New PointF(va.X, va.Y))
        punkte.Add(New PointF(vb.X, vb.Y))
        punkte.Add(New PointF(v2.X, v2.Y))

        Dim netoNeu = New List(Of IPerimeterLine)()

        ' New pieces are collected separately and only replace LineList after every line is
        ' processed, so the loop never runs over a list that is changing.
        For i As Integer = 0 To u.Net.LineList.Count - 1

            Dim p1 As PointF = New PointF(u.Net.LineList(i).StartPoint.X, u.Net.LineList(i).StartPoint.Y)
            Dim p2 As PointF = New PointF(u.Net.LineList(i).EndPoint.X, u.Net.LineList(i).EndPoint.Y)
            ' A line may come back as several pieces when the wedge crosses its middle.
            Dim r = PolygonIntersectsLines.GetLinesOutSidePolygon(p1, p2, punkte)
            If r IsNot Nothing Then
                For j As Integer = 0 To r.Count - 1
                    Dim pLine As PerimeterLine = New PerimeterLine()
                    pLine.SetValues(r(j)(0).X, r(j)(0).Y, r(j)(1).X, r(j)(1).Y)
                    netoNeu.Add(CType(pLine, IPerimeterLine))
                Next
            End If
        Next
        ' After this call each Net line is a new PerimeterLine built from the clipped coordinates.
        u.Net.LineList.Clear()
        For i As Integer = 0 To netoNeu.Count - 1
            u.Net.LineList.Add(netoNeu(i))
        Next
    End Sub

    ''' <summary>
    ''' Trims Net arcs against the same wedge polygon as OpenningCutLines. An arc that cannot reach
    ''' the wedge is kept, and an arc wholly inside it is dropped. Otherwise the arc is sampled into
    ''' short chords, the chords are clipped to the polygon, and the arc is replaced by the parts
    ''' before the first and after the last inside point.
    ''' </summary>
    Private Shared Sub OpenningCutArcs(ls As Double, u As IPerimeter, opening As Opening, nP1 As PointD, nP2 As PointD)
        Dim mp As PointD = New PointD(0, 0)
        Dim netoArcsNeu = New List(Of IPerimeterArc)()

        Dim v1 As Vector2D = New Vector2D(nP1)
        Dim v2 As Vector2D = New Vector2D(nP2)
        v1.Normalize()
        v2.Normalize()
        Dim length As Double = 2 * (Math.Sqrt((opening.xs(Linear.mm) ^ 2) + (opening.ys(Linear.mm) ^ 2)) + Math.Sqrt((opening.dx(Linear.mm) ^ 2) + (opening.dy(Linear.mm) ^ 2)))
        length = Math.Max(length, 2 * ls)
        v1 *= length
        v2 *= length
        Dim v3 As Vector2D = VectorGeo.BisectorsOfAnAngle(v1, v2)
        v3.Normalize()
        v3 *= 2 * ls
        Dim va As Vector2D = v1 + v3
        Dim vb As Vector2D = v2 + v3

        Dim punkte As List(Of PointF) = New List(Of PointF)()
        punkte.Add(New PointF(0, 0))
        punkte.Add(New PointF(v1.X, v1.Y))
        punkte.Add(New PointF(va.X, va.Y))
        punkte.Add(New PointF(vb.X, vb.Y))
        punkte.Add(New PointF(v2.X, v2.Y))

        ' As with the lines, the results are gathered in netoArcsNeu and written back after the
        ' loop.
        For i As Integer = 0 To u.Net.ArcList.Count - 1

            Dim currentArc As IPerimeterArc = u.Net.ArcList(i)
            ' Radius read in millimetres, the same unit as the opening values.
            Dim r As Double = currentArc.Radius(Linear.mm)
            Dim nP1Int1 As Vector2D = Nothing, nP1Int2 As Vector2D = Nothing
            Dim nP2Int1 As Vector2D = Nothing, nP2Int2 As Vector2D = Nothing

            'Schneidet nP1 den Kreis?
            If Not VectorGeo.PointOnPlane2D(currentArc.MPoint, mp, nP1, nP2) Then
                ' Feet of the perpendiculars from the arc centre onto the two tangent rays.
                Dim p1 = Geo.GetPlumbPointOnSection(mp, nP1, currentArc.MPoint)
                Dim p2 = Geo.GetPlumbPointOnSection(mp, nP2, currentArc.MPoint)

                ' When neither ray comes closer than r to the centre and the origin is not inside
                ' the circle, the arc cannot touch the wedge, so it is kept unchanged.
                If (p1 Is Nothing OrElse Geo.Distance(p1, currentArc.MPoint) > r) And
               (p2 Is Nothing OrElse Geo.Distance(p2, currentArc.MPoint) > r) And
               Geo.Distance(mp, currentArc.MPoint) >= r - 0.001 Then
                    netoArcsNeu.Add(currentArc)
                    Continue For
                End If

                ' The intersections are computed here, but only the other branch checks them.
                VectorGeo.IntersectionLineCircle(New Vector2D(currentArc.MPoint), r,
                             New Vector2D(0, 0), New Vector2D(nP1), nP1Int1, nP1Int2)

                VectorGeo.IntersectionLineCircle(New Vector2D(currentArc.MPoint), r,
                             New Vector2D(0, 0), New Vector2D(nP2), nP2Int1, nP2Int2)
            Else
                ' The centre lies in the wedge according to PointOnPlane2D.
                VectorGeo.IntersectionLineCircle(New Vector2D(currentArc.MPoint), r,
                         New Vector2D(0, 0), New Vector2D(nP1), nP1Int1, nP1Int2)

                VectorGeo.IntersectionLineCircle(New Vector2D(currentArc.MPoint), r,
                         New Vector2D(0, 0), New Vector2D(nP2), nP2Int1, nP2Int2)

                ' With no intersection on either ray, the arc is dropped from Net: Continue For
                ' skips the add to netoArcsNeu.
                If nP1Int1 Is Nothing And nP1Int2 Is Nothing And nP2Int1 Is Nothing And nP2Int2 Is Nothing Then
                    Continue For
                End If

            End If

            'AnzSeg
            Dim alpha = 2.8125
            ' The sweep in degrees, divided into steps of 2.8125°. A 90° arc gives 32 steps, and
            ' 34 points including the start and end points.
            Dim a = currentArc.Angle(Degree.DEG)
            Dim points = New List(Of PointD)()
            points.Add(New PointD(currentArc.StartPoint.X, currentArc.StartPoint.Y))
            ' Rounded down, so the last step up to EndPoint can be shorter than 2.8125°.
            Dim anzSegKreis = MathPlus.RoundDown(Of Integer)(a / alpha)
            Dim driveP = New PointD(currentArc.StartPoint.X, currentArc.StartPoint.Y)
            ' Each step moves driveP by 2.8125° around the centre, starting from StartPoint.
            For j As Integer = 1 To anzSegKreis
                Geo.DrivePoint_DEG(driveP, currentArc.MPoint, alpha)
                points.Add(New PointD(driveP.X, driveP.Y))
            Next
            points.Add(New PointD(currentArc.EndPoint.X, currentArc.EndPoint.Y))

            Dim radius = currentArc.Radius(Linear.mm)
            Dim sin = Math.Sin(alpha / 2.0 * Math.PI / 180.0)

            Dim newPoints = New List(Of PointF)()

            ' Each chord between neighbouring samples is clipped to the part inside the wedge. The
            ' endpoints of those parts are collected in order along the arc.
            For j As Integer = 0 To points.Count - 2

                Dim p1 = New PointF(points(j).X, points(j).Y)
                Dim p2 = New PointF(points(j + 1).X, points(j + 1).Y)
                ' Chords stand in for the curve, so the cut points are exact only to within the
                ' chord sag of a 2.8125° step.
                Dim r1 = PolygonIntersectsLines.GetLinesInSidePolygon(p1, p2, punkte)
                If r1 IsNot Nothing Then
                    For k As Integer = 0 To r1.Count - 1
                        newPoints.Add(r1(k)(0))
                        newPoints.Add(r1(k)(1))
                    Next
                End If
            Next

            ' No chord reaches into the wedge, so the arc stays whole.
            If newPoints.Count = 0 Then
                netoArcsNeu.Add(currentArc)
                Continue For
            End If

            ' The first and last inside points bound a single cut span. Any outside gap between
            ' them is removed with the cut.
            Dim p3 = newPoints(0)
            Dim p4 = newPoints(newPoints.Count - 1)
            ' f is the angle at the centre from the start to the first inside point, and l the
            ' angle from the end to the last inside point. A value below 0.001° means the cut
            ' reaches that end.
            Dim f = Geo.AngleBetweenThreePoints_DEG(currentArc.MPoint, currentArc.StartPoint, New PointD(p3.X, p3.Y))
            Dim l = Geo.AngleBetweenThreePoints_DEG(currentArc.MPoint, currentArc.EndPoint, New PointD(p4.X, p4.Y))

            ' The cut covers both ends, so the whole arc lies in the wedge and is removed.
            If f < 0.001 And l < 0.001 Then Continue For

            ' The cut starts at the arc start, so only the rest from p4 to the end is kept.
            If f < 0.001 And l >= 0.001 Then
                Dim a1 = New PerimeterArc()
                Dim v = New Vector2D(currentArc.MPoint)
                Dim v5 = New Vector2D(p4) - v
                Dim v4 = New Vector2D(currentArc.EndPoint) - v
                a1.SetValues(currentArc.MPoint.X, currentArc.MPoint.Y, currentArc.Radius(Linear.mm), v5.Angle, v4.Angle)
                netoArcsNeu.Add(CType(a1, IPerimeterArc))
            ElseIf f >= 0.001 And l < 0.001 Then
                ' The cut reaches the arc end, so only the part from the start to p3 is kept.
                Dim a1 = New PerimeterArc()
                Dim v = New Vector2D(currentArc.MPoint)
                Dim v5 = New Vector2D(p3) - v
                Dim v4 = New Vector2D(currentArc.StartPoint) - v
                a1.SetValues(currentArc.MPoint.X, currentArc.MPoint.Y, currentArc.Radius(Linear.mm), v4.Angle, v5.Angle)
                netoArcsNeu.Add(CType(a1, IPerimeterArc))
            Else
                ' The cut lies inside the arc, so it splits into two arcs: start to p3 and p4 to
                ' end.
                Dim a1 = New PerimeterArc()
                Dim v = New Vector2D(currentArc.MPoint)
                Dim v5 = New Vector2D(p3) - v
                Dim v4 = New Vector2D(currentArc.StartPoint) - v
                a1.SetValues(currentArc.MPoint.X, currentArc.MPoint.Y, currentArc.Radius(Linear.mm), v4.Angle, v5.Angle)
                netoArcsNeu.Add(CType(a1, IPerimeterArc))
                a1 = New PerimeterArc()
                v4 = New Vector2D(p4) - v
                v5 = New Vector2D(currentArc.EndPoint) - v
                a1.SetValues(currentArc.MPoint.X, currentArc.MPoint.Y, currentArc.Radius(Linear.mm), v4.Angle, v5.Angle)
                netoArcsNeu.Add(CType(a1, IPerimeterArc))
            End If
        Next

        ' Every arc in Net is replaced by the kept or trimmed arcs, and the dropped ones are gone.
        u.Net.ArcList.Clear()
        For i As Integer = 0 To netoArcsNeu.Count - 1
            u.Net.ArcList.Add(netoArcsNeu(i))
        Next

    End Sub

    ''' <summary>
    ''' Cuts every opening of the current model out of u.Net, one after another, so each cut works
    ''' on what the previous ones left. For each opening, two tangent points seen from the origin
    ''' set the wedge, and the lines are trimmed before the arcs.
    ''' </summary>
    Protected Sub AccountOpenings(ByVal ls As Double, ByVal u As IPerimeter)
        Dim model As HDBPosition = m_serviceContainer.GetService(Of IViewController)().Model
        ' With no openings, Net stays an exact copy of Gross.
        If model.Geometry.OpeningsList.Count = 0 Then Return 'Falls geplottete Durchbrüche vorhanden sind
        For iOpening As Integer = 0 To model.Geometry.OpeningsList.Count - 1
            Dim o = model.Geometry.OpeningsList(iOpening)
            Dim nP1 As PointD = New PointD()
            Dim nP2 As PointD = New PointD()

            ' A depth below 0.01 mm marks a round opening whose diameter is dx, centred at (xs,
            ' ys).
            If model.Geometry.OpeningsList(iOpening).dy(Linear.mm) < 0.01 Then
                Geo.TangentToCircle(New PointD(0, 0), New PointD(o.xs(Linear.mm), o.ys(Linear.mm)), o.dx(Linear.mm) / 2, nP1, nP2)
            Else

                ' ETA-family design codes use the overridable routine, which can widen the
                ' tangents. All other codes use the plain tangents to the rectangle.
                Select Case model.Common.DesignCode
                    Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                        Calculation_TangentToRectangleOpening(o, nP1, nP2)
                    Case Else
                        ' The rectangle is given by its lower-left corner (xs - dx / 2, ys - dy /
                        ' 2) and its size dx by dy.
                        Geo.TangentToRectangle(New PointD(0, 0), o.xs(Linear.mm) - o.dx(Linear.mm) / 2, o.ys(Linear.mm) - o.dy(Linear.mm) / 2, o.dx(Linear.mm), o.dy(Linear.mm), nP1, nP2)
                End Select
            End If

            ' A missing tangent skips only the current opening. The openings after it are
            ' still cut.
            If nP1 Is Nothing Or nP2 Is Nothing Then Continue For

            ' The lines and the arcs are both cut with the same tangent points, so they share one
            ' wedge.
            OpenningCutLines(ls, u, o, nP1, nP2)

            OpenningCutArcs(ls, u, o, nP1, nP2)
        Next
    End Sub

    'Buchtung aufgrund geänderter Bilder
    Sub SetUiPerimeter1(ByVal id As String, ByVal ls As Double, ByVal unitCase As Integer) Implements IPerimeterCalculation.SetUiPerimeter
        ' Same build as SetUiPerimeter, except that the case comes from the unitCase argument and
        ' there is no check for a missing value source. Cases 2, 3, 4, 6 and 7 run with affin =
        ' True, so their NoSides fallbacks are skipped, and 62 and 63 select the Case6Edge
        ' variants. m_Fall is still copied but not used for dispatch here.
        m_IsBladeColumn = m_designCodeCalculation.IsBladeColumn
        m_A = m_designCodeCalculation.a
        m_B = m_designCodeCalculation.b
        m_c = m_designCodeCalculation.c
        m_e = m_designCodeCalculation.e
        m_aIsBladeColumn = m_designCodeCalculation.aIsBladeColumn
        m_bIsBladeColumn = m_designCodeCalculation.bIsBladeColumn
        m_Fall = m_designCodeCalculation.UnitCase
        m_a1 = m_designCodeCalculation.a1
        m_b1 = m_designCodeCalculation.b1

        ' Lookup and creation by ID work as in SetUiPerimeter, so both overloads update the same
        ' stored perimeter for the same ID.
        Dim u As IPerimeter = Nothing

        Dim ir = CType(Me.m_PerimeterService, IRefresh)

        For i As Integer = 0 To m_PerimeterService.PerimeterList.Count - 1
            If m_PerimeterService.PerimeterList(i).ID = id Then
                u = m_PerimeterService.PerimeterList(i)
                Exit For
            End If
        Next

        If u Is Nothing Then
            u = New Perimeter
            CType(u, Perimeter).ID = id
            m_PerimeterService.PerimeterList.Add(u)
        End If

        ' Any number outside the listed cases leaves Gross as it was.
        Select Case unitCase
            Case 1 'Sonderfall Pririradecke
                SetUcritPerimeter_Case1(ls, u)
            Case 2 'Sonderfall Pririradecke
                SetUcritPerimeter_Case2(ls, u, True)
            Case 3 'Sonderfall Pririradecke
                SetUcritPerimeter_Case3(ls, u, True)
            Case 4
                SetUcritPerimeter_Case4(ls, u, True)
            Case 5
                SetUcritPerimeter_Case5(ls, u)
            Case 6
                SetUcritPerimeter_Case6(ls, u, True)
            ' 62 and 63 exist only in this overload, so SetUiPerimeter cannot reach the edge
            ' variants.
            Case 62
                SetUcritPerimeter_Case6Edge_X(ls, u)
            Case 63
                SetUcritPerimeter_Case6Edge_Y(ls, u)
            Case 7
                SetUcritPerimeter_Case7(ls, u, True)
            Case 8
                SetUcritPerimeter_Case8(ls, u)
            Case 9
                SetUcritPerimeter_Case9(ls, u)
            Case 10
                SetUcritPerimeter_Case10(ls, u)
        End Select

        ' As in SetUiPerimeter, only the cloned Net is cut by openings.
        CType(u, Perimeter).Net = CType(CType(u.Gross, PerimeterLineArcs).Clone(), IPerimeterLineArcs)

        AccountOpenings(ls, u)

        CType(u, IRefresh).Refresh()
    End Sub

    ''' <summary>
    ''' Computes the tangent points to a rectangular opening, then widens them when the wedge is
    ''' narrower than dr = √(dx · dy) where it crosses the corner picked below. The widened points
    ''' are written into the X and Y of nP1 and nP2, so the caller's wedge follows them.
    ''' </summary>
    Protected Overridable Sub Calculation_TangentToRectangleOpening(opening As Opening, ByRef nP1 As PointD, ByRef nP2 As PointD)
        Geo.TangentToRectangle(New PointD(0, 0), opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2, opening.dx(Linear.mm), opening.dy(Linear.mm), nP1, nP2)

        ' Without both tangents, the points are left as the tangent routine set them and the
        ' caller skips the opening.
        If nP1 Is Nothing Or nP2 Is Nothing Then Exit Sub

        Dim v1 As Vector2D = New Vector2D(nP1)
        Dim v2 As Vector2D = New Vector2D(nP2)
        Dim bisectors = VectorGeo.BisectorsOfAnAngle(v1, v2)

        Dim allpoints = New List(Of Vector2D)
        ' The four corners of the opening, all measured from the origin.
        allpoints.Add(New Vector2D(opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2))
        allpoints.Add(New Vector2D(opening.xs(Linear.mm) + opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2))
        allpoints.Add(New Vector2D(opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) + opening.dy(Linear.mm) / 2))
        allpoints.Add(New Vector2D(opening.xs(Linear.mm) + opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) + opening.dy(Linear.mm) / 2))

        ' The list is sorted by distance from the origin and index 1 is taken, which is the
        ' second-closest corner.
        Dim nearestpoint = allpoints.OrderBy(Function(v As Vector2D) As Double
                                                 Return v.Length
                                             End Function).ToList()(1)

        ' Perpendicular to the bisector, so the line through the corner crosses the wedge at right
        ' angles to its centre line.
        Dim normal = bisectors.Normal

        Dim v3 = nearestpoint + normal
        ' Crossings of that line with the two tangent rays. Their distance d is the wedge width at
        ' that corner.
        Dim intersection1 = VectorGeo.IntersectionLineLine(New Vector2D(), v1, nearestpoint, v3)
        Dim intersection2 = VectorGeo.IntersectionLineLine(New Vector2D(), v2, nearestpoint, v3)

        ' d is compared against dr below.
        Dim d = (intersection2 - intersection1).Length

        ' The side of a square with the same area as the opening. For dx = 400 and dy = 100, dr =
        ' 200.
        Dim dr = Math.Sqrt(opening.dx(Linear.mm) * opening.dy(Linear.mm))

        ' Only a narrower wedge is widened, and a wider one keeps the plain tangents. For example,
        ' with dr = 200 and d = 150, l = 25, so each point moves by 25 times the normal.
        If d < dr Then
            Dim l = (dr - d) / 2
            Dim v4 = New Vector2D(normal)
            ' The sign depends on the order of v1 and v2, so that the two points move apart rather
            ' than toward each other.
            If Not VectorGeo.IsPointOnRightSide(New Vector2D(), v1, v2) Then l *= -1

            v4 *= l

            ' The second point moves along +l · normal and the first along -l · normal, so the
            ' crossing points stay centred on the same line.
            Dim newIntersection2 = intersection2 + v4
            v4.Negate()
            Dim newIntersection1 = intersection1 + v4

            ' The objects passed in are changed in place, and the new points replace the tangent
            ' points for both cuts.
            nP1.X = newIntersection1.X
            nP1.Y = newIntersection1.Y
            nP2.X = newIntersection2.X
            nP2.Y = newIntersection2.Y
        End If
    End Sub

#End Region  'Methods

#Region "Enumerations"
    ''' <summary>
    ''' Bit flags, so corners are given as combinations such as Right Or Bottom. SetQuarterCircle
    ''' tests the bits one by one, while SetLine matches only single values.
    ''' </summary>
    <Flags>
    Protected Enum ColumnSide As Short
        ''' <summary>
        ''' Each member has its own bit, so any combination of sides stays distinct.
        ''' </summary>
        Left = 1
        Right = 2
        Top = 4
        Bottom = 8
    End Enum

#End Region  'Enumerations


End Class
