' Builds the critical punching-shear control perimeter around a column for the two SIA262
' design-code calculation types, one in the root namespace and one in HDB974. SetUiPerimeter gets
' the active design-code object, copies its column dimensions and edge lengths into fields, and
' finds or creates the perimeter with the given ID. It then dispatches on UnitCase to one
' SetUcritPerimeter_CaseN method that lays out arcs and lines on u.Gross around the column centre
' at the origin. Net is cloned from Gross and passed to AccountOpenings. The case methods and
' SetLine read only the fields copied in that first step, so they depend on SetUiPerimeter having
' run first.
Imports SOLRITO.Contracts
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Public Class PerimeterCalculationSIA262
    Inherits PerimeterCalculation

    ''' <summary>
    ''' Edge lengths copied from whichever SIA262 calculation is active. SetLine and cases 6 to 10
    ''' use them as line lengths in place of the full column sides.
    ''' </summary>
    Private m_a0 As Double
    Private m_b0 As Double
    ''' <summary>
    ''' Cleared on every SetUiPerimeter call and then set from the active strategy. After the guard,
    ''' at least one is non-null, and wherever both could apply the root SIA262Calculation is
    ''' checked first.
    ''' </summary>
    Private m_SIA262 As SIA262Calculation = Nothing
    Private m_SIA262_HDB974 As HDB974.SIA262Calculation = Nothing

    '------------------------------------------------------
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal designCodeCalculation As DesignCodeMethodBase)
        MyBase.New(serviceContainer, designCodeCalculation)
    End Sub

    '------------------------------------------------------
    Private Function GetDesignCodeMethodBase() As DesignCodeMethodBase
        ' Takes the strategy directly if it is already a DesignCodeMethodBase, otherwise the
        ' SelectedVariant of a variants calculation. It returns Nothing when there is no service
        ' or the strategy is neither type, and callers then skip all work.
        Dim CalculationService As ICalculationService = m_serviceContainer.GetService(Of ICalculationService)()
        If CalculationService IsNot Nothing Then
            If TypeOf CalculationService.CalculationStrategy Is DesignCodeMethodBase Then
                Return CType(CalculationService.CalculationStrategy, DesignCodeMethodBase)
            ElseIf TypeOf CalculationService.CalculationStrategy Is IDesignCodeVariantsCalculation Then
                Return CType(CType(CalculationService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, DesignCodeMethodBase)
            End If
        End If
        Return Nothing
    End Function

    '-------------------------------------------------------
    Public Overrides Sub SetUiPerimeter(ByVal id As String, ByVal ls As Double, ByVal affin As Boolean)
        ' The design-code object is looked up again on every call rather than kept from the
        ' constructor, so a strategy or variant changed since construction is used.
        m_designCodeCalculation = GetDesignCodeMethodBase()
        If m_designCodeCalculation Is Nothing Then Exit Sub
        Call SetValuesForCalculationOfPerimeter()

        m_SIA262 = Nothing
        m_SIA262_HDB974 = Nothing
        If TypeOf m_designCodeCalculation Is SIA262Calculation Then
            m_SIA262 = CType(m_designCodeCalculation, SIA262Calculation)
        End If
        If TypeOf m_designCodeCalculation Is HDB974.SIA262Calculation Then
            m_SIA262_HDB974 = CType(m_designCodeCalculation, HDB974.SIA262Calculation)
        End If
        ' Only the two SIA262 calculation types supply u_SIA43627, a0, b0 and delta, so any other
        ' design code leaves the perimeter list untouched.
        If m_SIA262 Is Nothing AndAlso m_SIA262_HDB974 Is Nothing Then Exit Sub

        m_IsBladeColumn = m_designCodeCalculation.IsBladeColumn
        Dim u_SIA_43627 As Double
        If m_SIA262 IsNot Nothing Then
            u_SIA_43627 = m_SIA262.Get_u_SIA43627(ls)
        Else
            u_SIA_43627 = m_SIA262_HDB974.Get_u_SIA43627(ls)
        End If
        ' These copies are the only inputs the case methods and SetLine read, so they must be
        ' taken before the Select Case below.
        m_A = m_designCodeCalculation.a
        m_B = m_designCodeCalculation.b
        m_c = m_designCodeCalculation.c
        m_e = m_designCodeCalculation.e
        m_aIsBladeColumn = m_designCodeCalculation.aIsBladeColumn
        m_bIsBladeColumn = m_designCodeCalculation.bIsBladeColumn
        m_Fall = m_designCodeCalculation.UnitCase
        m_a1 = m_designCodeCalculation.a1
        m_b1 = m_designCodeCalculation.b1
        If m_SIA262 IsNot Nothing Then
            m_a0 = m_SIA262.a0
            m_b0 = m_SIA262.b0
        Else
            m_a0 = m_SIA262_HDB974.a0
            m_b0 = m_SIA262_HDB974.b0
        End If

        Dim u As IPerimeter = Nothing
        Dim perimeterRefresh As IRefresh = CType(m_PerimeterService, IRefresh)
        ' Linear search by ID. The first match is reused and rebuilt, so repeated calls with the
        ' same ID update one entry instead of adding duplicates.
        For i As Integer = 0 To m_PerimeterService.PerimeterList.Count - 1
            If (m_PerimeterService.PerimeterList(i).ID = id) Then
                u = m_PerimeterService.PerimeterList(i)
                Exit For
            End If
        Next

        If (u Is Nothing) Then
            u = New Perimeter
            CType(u, Perimeter).ID = id
            m_PerimeterService.PerimeterList.Add(u)
        End If

        ' UnitCase selects the column situation. A value outside 1 to 10 builds nothing, and Net
        ' is then cloned from whatever Gross already holds.
        Select Case m_Fall
            Case 1 : Call Me.SetUcritPerimeter_Case1(ls, u)
            Case 2 : Call Me.SetUcritPerimeter_Case2(ls, u)
            Case 3 : Call Me.SetUcritPerimeter_Case3(ls, u)
            Case 4 : Call Me.SetUcritPerimeter_Case4(ls, u)
            Case 5 : Call Me.SetUcritPerimeter_Case5(ls, u)
            Case 6 : Call Me.SetUcritPerimeter_Case6(ls, u)
            Case 7 : Call Me.SetUcritPerimeter_Case7(ls, u)
            Case 8 : Call Me.SetUcritPerimeter_Case8(ls, u)
            Case 9 : Call Me.SetUcritPerimeter_Case9(ls, u)
            Case 10 : Call Me.SetUcritPerimeter_Case10(ls, u)
            Case Else
        End Select
        ' Net starts as a clone of the freshly built Gross. That is why this line sits after the
        ' case dispatch and before AccountOpenings, which receives the same perimeter.
        CType(u, Perimeter).Net = CType(CType(u.Gross, PerimeterLineArcs).Clone(), IPerimeterLineArcs)

        Call Me.AccountOpenings(ls, u)

        Dim u_SIA_43627_geb As Double = Math.Abs(u_SIA_43627 - u.Gross.length(mm))

        ' The refresh comes last so it sees both the final Gross and the Net left by
        ' AccountOpenings.
        Call CType(u, IRefresh).Refresh()
    End Sub 'SetUiPerimeter

    '--------------------------------------------------------------------------
    Protected Overrides Sub SetLine(ByVal side As ColumnSide, ByVal ls As Double, ByVal periLine As IPerimeterLine, ByVal inclusiveDistanceFromEdge As Boolean)
        ' Each side is first laid out as a horizontal line from the origin, then moved out by ls
        ' from the column face. With inclusiveDistanceFromEdge set, the line is shortened to a0 or
        ' b0. On Bottom and Top, the shortened line keeps the right-hand end: for m_A 400, m_a0
        ' 100, m_B 300 and ls 50, Bottom runs from x 100 to 200 at y -200.
        Dim l As PerimeterLine = CType(periLine, PerimeterLine)
        Select Case side
            Case ColumnSide.Bottom
                If inclusiveDistanceFromEdge Then
                    l.SetValues(m_A - m_a0, 0, m_A, 0)
                Else
                    l.SetValues(0, 0, m_A, 0)
                End If
                l.Translate(-m_A / 2, -m_B / 2 - ls)
            Case ColumnSide.Top
                If inclusiveDistanceFromEdge Then
                    l.SetValues(m_A - m_a0, 0, m_A, 0)
                Else
                    l.SetValues(0, 0, m_A, 0)
                End If
                l.Translate(-m_A / 2, m_B / 2 + ls)

            ' Left and Right are built horizontally, placed with their start at the lower column
            ' corner offset by ls, and then turned 90 degrees about that start to stand vertical.
            ' The shortened length m_b0 therefore counts from the bottom corner.
            Case ColumnSide.Left
                If inclusiveDistanceFromEdge Then
                    l.SetValues(0, 0, m_b0, 0)
                Else
                    l.SetValues(0, 0, m_B, 0)
                End If
                l.Translate(-m_A / 2 - ls, -m_B / 2)
                l.RotateAt(90, l.StartPoint)
            Case ColumnSide.Right
                If inclusiveDistanceFromEdge Then
                    l.SetValues(0, 0, m_b0, 0)
                Else
                    l.SetValues(0, 0, m_B, 0)
                End If
                l.Translate(m_A / 2 + ls, -m_B / 2)
                l.RotateAt(90, l.StartPoint)
        End Select
    End Sub 'SetLine

    '----------------------------------------------------------------------------
    'SIA262:2013 section 5.3.2: Innerer Kontrollperimeter u1 (innerste Rundumkontrolle)
    ' single or several configurations can occur
    '           -       -       -       -       config.1
    '       _____________________________
    '       |                           |       -
    '       |                           |       |         #
    '       |     /                   \ |       |       p.u. circles with lsp
    '       |    .            .         |       |         #
    '       |                           |
    '       |                           |       ----------  ls
    '       |                           |       -           -         -   m_a0
    '       |                           |       | area    | area    |   -   |
    '       |                           |       |   2     |   1     |   |   |
    '       |                           |       |<lssp>   |         |   |   |
    '       |                           |___________________________|  m_b0 |
    '              #       .       #            m_A/2           config.2  -   -
    Protected Overrides Sub SetUcritPerimeter_Case6(ByVal ls As Double, ByVal u As IPerimeter)
        ' With no inner perimeter configuration, the general case 5 layout is used instead.
        If m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType = PerimeterType.None Then
            Call Me.SetUcritPerimeter_Case5(ls, u) : Exit Sub
        End If

        ' The two side lines are drawn only when delta reaches 180. A smaller delta gives an arc
        ' alone.
        Dim UcritLineCount As Integer = 2 ' lines
        If m_SIA262 IsNot Nothing AndAlso m_SIA262.delta < 180 Then UcritLineCount = 0
        If m_SIA262_HDB974 IsNot Nothing AndAlso m_SIA262_HDB974.delta < 180 Then UcritLineCount = 0
        Call Me.SetPerimeterElementsCount(u.Gross, UcritLineCount, 1) ' arcs
        Dim uArc As PerimeterArc = CType(u.Gross.ArcList(0), PerimeterArc)

        Dim extended_delta As Double
        If m_SIA262 IsNot Nothing Then
            extended_delta = Math.Min(180, m_SIA262.delta)
        Else
            extended_delta = Math.Min(180, m_SIA262_HDB974.delta)
        End If
        ' The arc spans extended_delta and is centred on 270 degrees, straight down. For delta 120
        ' it runs from 210 to 330 degrees. For delta 180 or more it is the full lower half circle
        ' from 180 to 360, and the lines continue it upward.
        Dim alpha As Double = (270 - extended_delta / 2)
        ' set arc
        uArc.SetValues(0, 0, m_A / 2 + ls, alpha, alpha + extended_delta)
        If UcritLineCount > 0 Then
            Dim l As PerimeterLine = CType(u.Gross.LineList(0), PerimeterLine)
            ' The lines rise vertically from y 0 at x equal to minus and plus (m_A/2 + ls), length
            ' m_b0, and meet the ends of the half-circle arc.
            l.SetValues(0, 0, m_b0, 0)
            l.Translate(-m_A / 2 - ls, 0)
            l.RotateAt(90, l.StartPoint)

            l = CType(u.Gross.LineList(1), PerimeterLine)
            l.SetValues(0, 0, m_b0, 0)
            l.Translate(m_A / 2 + ls, 0)
            l.RotateAt(90, l.StartPoint)
        End If
        If (TypeOf u.Gross Is ITransform) Then
            With CType(u.Gross, ITransform)
                ' The whole figure is first built opening toward the top and then rotated to match
                ' the free edge. With a single configuration, each set Rand_ flag adds its own
                ' rotation in turn. With the LongSide bit, only Rand_Unten is considered, and
                ' otherwise only Rand_Links and Rand_Rechts are.
                If m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType = PerimeterType.SingleConfiguration Then
                    If PL.Rand_Links Then .Rotate(90)
                    If PL.Rand_Unten Then .Rotate(180)
                    If PL.Rand_Rechts Then .Rotate(270)
                ElseIf (m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType And PerimeterType.LongSide) Then
                    If PL.Rand_Unten Then .Rotate(180)
                Else
                    If PL.Rand_Links Then .Rotate(90)
                    If PL.Rand_Rechts Then .Rotate(270)
                End If
            End With
        End If
    End Sub 'SetUcritPerimeter_Case6

    '-----------------------------------------------------------------
    'SIA262:2013 section 5.3.2: Innerer Kontrollperimeter u1 (innerste Rundumkontrolle)
    'Case 7.1:
    '       -       -       -       
    '   _________________________
    '   |                       |   -       -       
    '   |          /            |   |       |       
    '   |         .      .      |   |    #      #
    '   |     /             \   |   |  #   p.u.   #
    '   |    .   .           .  |   |   circles with lsp
    '   |     \             /   |   |  #         #
    '   |         .      .      |   |   .    #    .
    '   |                       |   |        .    .
    '   |                       |   -      #   #   #
    '   |                       |       ______________________________
    '   |                       |       |<lssp>|        |            |
    '   |                       |   
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |_______________________|
    '           #      .    #
    '           |<lssp>|
    'Case 7.2:
    '       -       -       -       
    '   _________________________
    '   |                       |   -       
    '   |          /            |   |       
    '   |         .      .      |   |       
    '   |     /             \   |   |     #      #
    '   |    .   .           .  |   |   #      u.circles with lsp
    '   |     \             /   |   |      #      #
    '   |         .      .      |   |   .     _______________
    '   |                       |   |    .    .      |<lssp>|
    '   |                       |   -      #   #   #
    '   |                       |      
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |  |<lssp>|
    '   |                       |   _________________
    '   |_______________________|   |       .      car-free
    '              #    .    #      |   #   p.u.circles with lsp
    'Case 7.3:                      |      .       |  .
    '       -       -       -       |   .   #      | .
    '   _________________________   |    .   .     |  .
    '   |                       |   |      #       |.
    '   |          /            |   |             # 
    '   |         .      .      |   |            .
    '   |     /             \   |   |           #p.u.circle with lsp
    '   |    .   .           .  |   |            .
    '   |     \             /   |   |             #
    '   |         .      .      |   |            . .
    '   |                       |   |      #   .   #
    '   |                       |   -        .   .
    '   |                       |            #   #
    '   |                       |
    '   |                       |                
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |          <lssp>
    '   |                       |        _____________
    '   |_______________________|        |            |             
    '              #      .      .       |   #    . #  
    '                        #           |     .    . .
    '                                    |       #    #
    Protected Overrides Sub SetUcritPerimeter_Case7(ByVal ls As Double, ByVal u As IPerimeter)
        If m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType = PerimeterType.None Then
            Call Me.SetUcritPerimeter_Case5(ls, u) : Exit Sub
        End If
        ' A single configuration falls back to the case 6 layout, so the code below handles only
        ' the several-configuration corner layout.
        If (m_ValuesForCalculationOfPerimeter.GetInnerPerimeterType And PerimeterType.SingleConfiguration) Then
            Call Me.SetUcritPerimeter_Case6(ls, u) : Exit Sub
        End If

        Dim UcritLineCount As Integer = 2 ' lines
        ' The lines appear only when delta reaches 90. Below that, the perimeter is just the arc.
        If m_SIA262 IsNot Nothing AndAlso m_SIA262.delta < 90 Then UcritLineCount = 0
        If m_SIA262_HDB974 IsNot Nothing AndAlso m_SIA262_HDB974.delta < 90 Then UcritLineCount = 0
        Call Me.SetPerimeterElementsCount(u.Gross, UcritLineCount, 1) 'lines, arcs
        Dim uArc As PerimeterArc = CType(u.Gross.ArcList(0), PerimeterArc)

        Dim extended_delta As Double
        If m_SIA262 IsNot Nothing Then
            extended_delta = Math.Min(90, m_SIA262.delta)
        Else
            extended_delta = Math.Min(90, m_SIA262_HDB974.delta)
        End If
        ' The arc is centred on 315 degrees, the lower right diagonal, and spans at most 90
        ' degrees. For delta 60 it runs from 285 to 345 degrees, and for delta 90 or more from 270
        ' to 360.
        Dim alpha As Double = (315 - extended_delta / 2)
        ' set arc
        uArc.SetValues(0, 0, m_A / 2 + ls, alpha, alpha + extended_delta)
        If UcritLineCount > 0 Then
            Dim l As PerimeterLine = CType(u.Gross.LineList(0), PerimeterLine)
            ' A vertical line of length m_b0 rises from y 0 at x = m_A/2 + ls, continuing the
            ' arc's 360 degree end.
            l.SetValues(0, 0, m_b0, 0)
            l.Translate(m_A / 2 + ls, 0)
            l.RotateAt(90, l.StartPoint)

            l = CType(u.Gross.LineList(1), PerimeterLine)
            ' A horizontal line of length m_a0 ends at x 0 at y = -(m_A/2 + ls), continuing the
            ' arc's 270 degree end. The zero-degree RotateAt leaves it horizontal.
            l.SetValues(0, 0, m_a0, 0)
            l.Translate(-m_a0, -m_A / 2 - ls)
            l.RotateAt(0, l.StartPoint)
        End If
        If (TypeOf u.Gross Is ITransform) Then
            With CType(u.Gross, ITransform)
                ' mirror about X0 and Y0               
                If PL.Rand_Unten Then .Mirror(New PointD(), 0)
                If PL.Rand_Rechts Then .Mirror(New PointD(), 90)
            End With
        End If
    End Sub 'SetUcritPerimeter_Case7

    '------------------------------------------------------------------
    ' innerer Kreisrand
    '------------------------------------------------------------------
    Protected Overrides Sub SetUcritPerimeter_Case8(ByVal ls As Double, ByVal u As IPerimeter)
        Call Me.SetPerimeterElementsCount(u.Gross, 2, 1) ' # lines, # circles
        Dim uArc As PerimeterArc = CType(u.Gross.ArcList(0), PerimeterArc)

        ' A quarter circle of radius ls only, from 270 to 360 degrees, centred on the lower right
        ' column corner at (m_A/2, -m_A/2). Both offsets use m_A.
        uArc.SetValues(0, 0, ls, 270, 360)
        uArc.Translate(m_A / 2, -m_A / 2)

        Dim l As PerimeterLine = CType(u.Gross.LineList(0), PerimeterLine)
        ' The bottom line has length m_a0 and ends at x = m_A/2, directly below the corner at the
        ' arc's start.
        l.SetValues(0, 0, m_a0, 0)
        l.Translate(m_A / 2 - m_a0, -m_A / 2 - ls)

        l = CType(u.Gross.LineList(1), PerimeterLine)
        ' The side line stands at x = m_A/2 + ls, rising from the corner height at the arc's end,
        ' length m_b0.
        l.SetValues(0, 0, m_b0, 0)
        l.Translate(m_A / 2 + ls, -m_A / 2)
        l.RotateAt(90, l.StartPoint)

        If (TypeOf u.Gross Is ITransform) Then
            With CType(u.Gross, ITransform)
                ' mirror about X0 and Y0
                If PL.Rand_Unten Then .Mirror(New PointD(), 0)
                If PL.Rand_Rechts Then .Mirror(New PointD(), 90)
            End With
        End If
    End Sub 'SetUcritPerimeter_Case8


    '------------------------------------------------------------------------------------------
    'PLACEMENT:         MIDDLE 
    'Rule:              KP1
    'Special Condition: (special condition for equivalent areas)
    '
    '    -      -        -     
    '    |      |     __________    -    
    '    |      |     |        |    |    
    '    |      |     |        |   m_A
    '    |      |     |        |    |    
    'm_A/2     m1/2    |________|   -
    '    |      |          |                                       |
    '    |      |          |<------------  m_A/2  --------------->|
    '    |      |          |          u_lcrit
    '    |      |          |<---------  2 * m_A/2  --------->|    |
    '    _      _                                             |<ls>|
    '          |<----------- m_A + 2 * m_A/2 + 2 * ls ----------->|
    ' 
    Protected Overrides Sub SetUcritPerimeter_Case9(ByVal ls As Double, ByVal u As IPerimeter)
        ' For a blade column along a, the bottom side is split into two end pieces, so one extra
        ' line is needed.
        If m_aIsBladeColumn Then
            Call Me.SetPerimeterElementsCount(u.Gross, 4, 2) ' 4 lines, 2 circles
        Else
            Call Me.SetPerimeterElementsCount(u.Gross, 3, 2) ' 3 lines, 2 circles
        End If

        ' The two quarter circles round the bottom corners, and the lines below join them along
        ' the bottom, left and right sides.
        Call SetQuarterCircle(ColumnSide.Right Or ColumnSide.Bottom, ls, u.Gross.ArcList(0))
        Call SetQuarterCircle(ColumnSide.Left Or ColumnSide.Bottom, ls, u.Gross.ArcList(1))

        'set lines
        Dim i As Integer = 0
        If m_aIsBladeColumn Then
            Dim l As PerimeterLine = CType(u.Gross.LineList(i), PerimeterLine)
            ' Each end piece is m_a1/2 long and placed flush with one column end. For m_A 1000 and
            ' m_a1 400, the pieces span x -500 to -300 and 300 to 500, both at y = -m_B/2 - ls.
            l.SetValues(0, 0, m_a1 / 2, 0)
            l.Translate(-m_A / 2, -m_B / 2 - ls)

            i += 1
            l = CType(u.Gross.LineList(i), PerimeterLine)
            l.SetValues(0, 0, m_a1 / 2, 0)
            l.Translate((m_A - m_a1) / 2, -m_B / 2 - ls)
        Else
            Call Me.SetLine(ColumnSide.Bottom, ls, u.Gross.LineList(i))
        End If
        i += 1
        ' The side lines use the inclusive form, so each is only m_b0 long from the bottom corner
        ' upward.
        Call Me.SetLine(ColumnSide.Left, ls, u.Gross.LineList(i), True)
        i += 1
        Call Me.SetLine(ColumnSide.Right, ls, u.Gross.LineList(i), True)
        If (TypeOf u.Gross Is ITransform) Then
            With CType(u.Gross, ITransform)
                ' Rotations are about the origin and are applied in sequence for every set Rand_
                ' flag.
                If PL.Rand_Links Then .RotateAt(90, New PointD())
                If PL.Rand_Unten Then .RotateAt(180, New PointD())
                If PL.Rand_Rechts Then .RotateAt(270, New PointD())
            End With
        End If
    End Sub 'SetUcritPerimeter_Case9

    '--------------------------------------------------------------------------
    'PLACEMENT:         MIDDLE or CORNER or SINGLE SIDED  
    'Rule:              KP1
    'Special Condition: - sparcase (special condition for equivalent areas) 
    'C/P  A
    '                             
    '   _________________________       -       
    '   |                       |       |       
    '   |                       |       |      A/2
    '   |                       |       |       
    '   |                       |       -       
    '   |                       |   
    ' A/2                       |   
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |                       |
    '   |_______________________|
    '              #      .      .        
    '                        #           
    '                 
    'C    A
    ' __________________________
    ' |                        |
    ' |                        |
    ' |<-----------------  <ls>|
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |                        |
    ' |       ________________ |
    ' |       |               #|
    ' |       |<----  ls  ---->|.
    ' |_______|________________|.
    ' 
    ' ls*0.0024*(upm+2*ls)    (upm=m_A if smaller square side)
    Protected Overrides Sub SetUcritPerimeter_Case10(ByVal ls As Double, ByVal u As IPerimeter)
        ' A square column, within 0.001, uses the general case 5 layout.
        If Math.Abs(m_A - m_B) < 0.001 Then ' äquivalente Fläche
            Call SetUcritPerimeter_Case5(ls, u) : Exit Sub
        End If
        If Not m_IsBladeColumn Then
            ' The non-blade outline is a stadium shape: two half circles of radius Amin/2 + ls
            ' whose centres are e_short from the origin, joined by top and bottom lines of length
            ' 2*e_short. For m_A 600, m_B 300 and ls 100, e_short is 150 and R is 250, so the
            ' lines run from x -150 to 150 at y plus and minus 250.
            Call Me.SetPerimeterElementsCount(u.Gross, 2, 2) ' two lines, two circles
            'groesste Abmessung getrennt von der kleinsten
            Dim Amax As Double = m_A
            Dim Amin As Double = m_B

            Dim e_short As Double = Math.Abs(m_A - m_B) / 2

            If Amin > Amax Then
                Amax = m_B
                Amin = m_A
            End If
            Dim R As Double = Amin / 2 + ls
            Dim uArc As PerimeterArc = CType(u.Gross.ArcList(0), PerimeterArc)
            uArc.SetValues(0, 0, R, -90, 90)
            uArc.Translate(e_short, 0)
            uArc = CType(u.Gross.ArcList(1), PerimeterArc)
            uArc.SetValues(0, 0, R, 90, 270)
            uArc.Translate(-e_short, 0)

            Dim l As PerimeterLine = CType(u.Gross.LineList(0), PerimeterLine)
            l.SetValues(0, 0, 2 * e_short, 0)
            l.Translate(-e_short, R)

            l = CType(u.Gross.LineList(1), PerimeterLine)
            l.SetValues(0, 0, 2 * e_short, 0)
            l.Translate(-e_short, -R)

            ' The shape is built with its long axis along X. When m_B is the longer side, it is
            ' turned 90 degrees about the origin.
            If m_B > m_A AndAlso TypeOf u.Gross Is ITransform Then
                CType(u.Gross, ITransform).RotateAt(90, New PointD())
            End If
        Else 'blade column
            Dim Amax As Double = m_A
            Dim Amin As Double = m_B
            ' For a blade column, the edge lengths are swapped along with the sides, so a0Max
            ' always belongs to the longer side.
            Dim a0Max As Double = m_a0
            Dim a0Min As Double = m_b0

            Dim e_short As Double = Math.Abs(m_A - m_B) / 2

            If Amin > Amax Then
                Amax = m_B
                Amin = m_A
                a0Max = m_b0
                a0Min = m_a0
            End If
            Dim R As Double = Amin / 2 + ls
            Dim ElemCount As Integer = 4 ' number of lines
            Dim extended_delta As Double
            ' The four straight pieces are kept only when delta is at least 180. Otherwise only
            ' the two end arcs remain.
            If m_SIA262 IsNot Nothing AndAlso m_SIA262.delta < 180 Then
                ElemCount = 0
            End If
            If m_SIA262_HDB974 IsNot Nothing AndAlso m_SIA262_HDB974.delta < 180 Then
                ElemCount = 0
            End If
            Call Me.SetPerimeterElementsCount(u.Gross, ElemCount, 2) ' lines, arcs

            Dim uArc As PerimeterArc = CType(u.Gross.ArcList(0), PerimeterArc)
            If m_SIA262 IsNot Nothing Then
                extended_delta = Math.Min(180, m_SIA262.delta)
            Else
                extended_delta = Math.Min(180, m_SIA262_HDB974.delta)
            End If
            ' Each end arc spans at most 180 degrees. The right one is centred on 0 degrees and
            ' the left one on 180 degrees, so delta 120 gives -60 to 60 and 120 to 240.
            Dim alpha As Double = 0.0 - (extended_delta / 2)
            ' set arc
            uArc.SetValues(0, 0, R, alpha, alpha + extended_delta)
            uArc.Translate(e_short, 0)
            uArc = CType(u.Gross.ArcList(1), PerimeterArc)
            alpha = 180.0 - (extended_delta / 2)
            ' set arc
            uArc.SetValues(0, 0, R, alpha, alpha + extended_delta)
            uArc.Translate(-e_short, 0)

            If ElemCount > 0 Then ' set lines
                Dim l As PerimeterLine = CType(u.Gross.LineList(0), PerimeterLine)
                ' Instead of one long line per side, each side gets two pieces of length a0Max,
                ' each touching one arc centre. The top-right piece runs from e_short - a0Max to
                ' e_short at y = R, and the top-left piece from -e_short to -e_short + a0Max.
                l.SetValues(0, 0, a0Max, 0)
                l.Translate(e_short - a0Max, R)
                l = CType(u.Gross.LineList(1), PerimeterLine)
                l.SetValues(0, 0, a0Max, 0)
                l.Translate(-e_short, R)
                l = CType(u.Gross.LineList(2), PerimeterLine)
                l.SetValues(0, 0, a0Max, 0)
                l.Translate(e_short - a0Max, -R)
                l = CType(u.Gross.LineList(3), PerimeterLine)
                l.SetValues(0, 0, a0Max, 0)
                l.Translate(-e_short, -R)
            End If
            If m_B > m_A AndAlso TypeOf u.Gross Is ITransform Then
                CType(u.Gross, ITransform).RotateAt(90, New PointD())
            End If
        End If
    End Sub 'SetUcritPerimeter_Case10

    Protected Overrides Sub Calculation_TangentToRectangleOpening(opening As Opening, ByRef nP1 As PointD, ByRef nP2 As PointD)
        ' The opening's centre coordinates xs and ys are turned into its lower-left corner by
        ' subtracting half of dx and dy, all in mm. That rectangle is passed to
        ' Geo.TangentToRectangle with the column centre (0, 0) as the first point, and the results
        ' come back through nP1 and nP2 by reference.
        SellaVia.Math.Geo.TangentToRectangle(New PointD(0, 0), opening.xs(mm) - opening.dx(mm) / 2, opening.ys(mm) - opening.dy(mm) / 2, opening.dx(mm), opening.dy(mm), nP1, nP2)
    End Sub

End Class 'PerimeterCalculationSIA262
