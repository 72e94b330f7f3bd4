' Draws a steel shear head in 2D plan and the round openings placed against column faces.
' setGraphic reads the profile dimensions in the current measurement unit, keeps half of B as the
' opening radius, clears the orientation state, and adds a central rectangle plus four strips
' whose fill colors stay bound to the color service. The four tryGetOpeningData overrides share
' that radius and the nullable rotation flag: the first successful call fixes whether the
' top/bottom or the left/right pair is used, and the other pair fails afterwards.
' SteelShearHeadOpening is a part picture holding a background-colored circle with a black polygon
' on it, rebuilt whenever its radius changes.
Imports SellaVia.ViewGraphic
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports ASFrame.Extensions

Public Class SteelShearHeadHN2DPlan
    Inherits ASteelShearHeadPlan

    Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
        MyBase.New(viewPort, serviceContainer, profile, uProfile)
    End Sub

    Public Sub New(ByVal viewPort As vp_Viewport, ByVal serviceContainer As IApplicationService, profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile, showDimensionLines As Boolean)
        MyBase.New(viewPort, serviceContainer, profile, uProfile, showDimensionLines)
    End Sub

    Protected Overrides Sub setGraphic(profile As SteelShearHeadProfile, uProfile As SteelShearHeadUProfile)
        Dim dH1 As Double = profile.A.Value(m_measurementUnit)
        Dim dB1 As Double = profile.E.Value(m_measurementUnit)
        Dim dWeb As Double = profile.B.Value(m_measurementUnit)
        Dim dB2 As Double = profile.D1.Value(m_measurementUnit)
        Dim dHC As Double = profile.D2.Value(m_measurementUnit)

        Dim colors = m_serviceProvider.GetService(Of ColorProxyController)()
        ' Resetting to undetermined lets the next opening query choose the side pair again after a
        ' rebuild.
        m_isRotated = Nothing

        ' Example: B = 20 gives an opening radius of 10.
        m_openingRadius = dWeb / 2.0

        Dim contentRectangle = New vp_Rectangle()
        Me.Add(contentRectangle)
        If Not colors Is Nothing Then
            ' The local copy gives each lambda its own rectangle, because contentRectangle is
            ' reassigned for the next shape and a lambda captures the variable, not its current
            ' value.
            Dim rectangle = contentRectangle
            rectangle.FillColor = colors.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colors.SteelShearHeadColor,
                                 Function() rectangle.FillColor)
        End If
        ' The central rectangle spans dB2 in x and dB1 in y around the origin. With dB2 = 100 and
        ' dB1 = 300 it covers x −50..50 and y −150..150.
        CType(contentRectangle, vp_RectangleP).SetValue(-dB2 / 2.0, -dB1 / 2.0, dB2 / 2.0, dB1 / 2.0)

        ' dH is the width of each side strip. With dB1 = 300 and dB2 = 100, dH = 100.
        Dim dH As Double = (dB1 - dB2) / 2.0
        contentRectangle = New vp_Rectangle()
        Me.Add(contentRectangle)
        If Not colors Is Nothing Then
            Dim strip = contentRectangle
            strip.FillColor = colors.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colors.SteelShearHeadColor,
                                 Function() strip.FillColor)
        End If
        CType(contentRectangle, vp_RectangleP).SetValue(-dH / 2.0, -dHC / 2.0, dH / 2.0, dHC / 2.0)
        ' The x center −(dH+dB2)/2 puts the strip's inner edge on the central rectangle's edge at
        ' −dB2/2: with the numbers above the center is −100, so the strip spans −150..−50. The y
        ' center lies just outside the web band: with dWeb = 20 and dHC = 10 it spans −20..−10.
        contentRectangle.Move(-(dH + dB2) / 2.0, -dWeb / 2.0 - dHC / 2.0)

        contentRectangle = New vp_Rectangle()
        Me.Add(contentRectangle)
        If Not colors Is Nothing Then
            Dim strip = contentRectangle
            strip.FillColor = colors.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colors.SteelShearHeadColor,
                                 Function() strip.FillColor)
        End If
        CType(contentRectangle, vp_RectangleP).SetValue(-dH / 2.0, -dHC / 2.0, dH / 2.0, dHC / 2.0)
        ' Mirror of the previous strip across the y axis.
        contentRectangle.Move((dH + dB2) / 2.0, -dWeb / 2.0 - dHC / 2.0)

        contentRectangle = New vp_Rectangle()
        Me.Add(contentRectangle)
        If Not colors Is Nothing Then
            Dim strip = contentRectangle
            strip.FillColor = colors.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colors.SteelShearHeadColor,
                                 Function() strip.FillColor)
        End If
        CType(contentRectangle, vp_RectangleP).SetValue(-dH / 2.0, -dHC / 2.0, dH / 2.0, dHC / 2.0)
        ' These two strips mirror the lower pair above the web band, spanning y 10..20 in the
        ' example.
        contentRectangle.Move(-(dH + dB2) / 2.0, dWeb / 2.0 + dHC / 2.0)

        contentRectangle = New vp_Rectangle()
        Me.Add(contentRectangle)
        If Not colors Is Nothing Then
            ' Capturing contentRectangle directly works here only because the variable is not
            ' reassigned after this block.
            contentRectangle.FillColor = colors.SteelShearHeadColor
            m_bindings.AddOneWay(Function() colors.SteelShearHeadColor,
                                 Function() contentRectangle.FillColor)
        End If
        CType(contentRectangle, vp_RectangleP).SetValue(-dH / 2.0, -dHC / 2.0, dH / 2.0, dHC / 2.0)
        contentRectangle.Move((dH + dB2) / 2.0, dWeb / 2.0 + dHC / 2.0)

    End Sub

    ''' <summary>
    ''' Set in setGraphic and handed out by all four opening queries.
    ''' </summary>
    Private m_openingRadius As Double
    ''' <summary>
    ''' Nothing means undetermined, True means the top/bottom pair was chosen and the graphic
    ''' turned, False means the left/right pair was chosen.
    ''' </summary>
    Private m_isRotated As Boolean?
    ''' <summary>
    ''' Succeeds only for a positive column height while the state is undetermined or rotated. On
    ''' failure r, p and the state are untouched. The center sits at halfSideLength + r so the
    ''' circle touches the column face: height 400 and r 10 give (0, 210).
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataTop(ByVal position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim halfSideLength As Double = getColumnHeight(position) / 2.0
        Dim success As Boolean = (halfSideLength > 0.0) AndAlso
                (Not m_isRotated.HasValue OrElse (m_isRotated.HasValue AndAlso m_isRotated.Value))
        If success Then
            If Not m_isRotated.HasValue Then
                ' The first top/bottom success locks the orientation and makes the single Drive
                ' call about the origin with 90.0; later calls skip it while the flag stays set.
                m_isRotated = True
                'Singular rotation to simplify geometry creation
                Drive(New vp_Point(), 90.0)
            End If

            r = m_openingRadius
            p = New vp_Point(0.0, halfSideLength + r)
        End If

        Return success
    End Function
    ''' <summary>
    ''' Uses the column width and succeeds only while the state is undetermined or unrotated. The
    ''' first success fixes False without any rotation. Width 300 and r 10 give (160, 0).
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataRight(ByVal position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim halfSideLength As Double = getColumnWidth(position) / 2.0
        Dim success As Boolean = (halfSideLength > 0.0) AndAlso
                (Not m_isRotated.HasValue OrElse (m_isRotated.HasValue AndAlso Not m_isRotated.Value))
        If success Then
            If Not m_isRotated.HasValue Then
                m_isRotated = False
            End If

            r = m_openingRadius
            p = New vp_Point(halfSideLength + r, 0.0)
        End If

        Return success
    End Function
    ''' <summary>
    ''' Mirrors the top query below the origin. Either of the two may be the one that performs the
    ''' rotation.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataBottom(ByVal position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim halfSideLength As Double = getColumnHeight(position) / 2.0
        Dim success As Boolean = (halfSideLength > 0.0) AndAlso
                (Not m_isRotated.HasValue OrElse (m_isRotated.HasValue AndAlso m_isRotated.Value))
        If success Then
            If Not m_isRotated.HasValue Then
                m_isRotated = True
                'Singular rotation
                Drive(New vp_Point(), 90.0)
            End If
            If m_isRotated.GetValueOrDefault() Then
                halfSideLength = getColumnHeight(position) / 2.0
            End If

            r = m_openingRadius
            p = New vp_Point(0.0, -(halfSideLength + r))
        End If

        Return success
    End Function
    ''' <summary>
    ''' Mirrors the right query on the negative x side.
    ''' </summary>
    Protected Overrides Function tryGetOpeningDataLeft(ByVal position As HDBPosition, ByRef r As Double, ByRef p As vp_Point) As Boolean
        Dim halfSideLength As Double = getColumnWidth(position) / 2.0
        Dim success As Boolean = (halfSideLength > 0.0) AndAlso
                (Not m_isRotated.HasValue OrElse (m_isRotated.HasValue AndAlso Not m_isRotated.Value))
        If success Then
            If Not m_isRotated.HasValue Then
                m_isRotated = False
            End If

            r = m_openingRadius
            p = New vp_Point(-(halfSideLength + r), 0.0)
        End If

        Return success
    End Function

End Class

''' <summary>
''' A circle filled with the viewport background, with a black polygon drawn over it, positioned by
''' moving the whole picture.
''' </summary>
Public Class SteelShearHeadOpening
    Inherits vp_PartPicture

    ' Defining my variables
    Private m_r As Double = 0.0
    ''' <summary>
    ''' Holds the current offset. Move updates it in place, so the point passed to the constructor
    ''' is never stored.
    ''' </summary>
    Private m_p As vp_Point = New vp_Point()

    ''' <summary>
    ''' The shapes are built around the origin first, then the whole picture is moved to p.
    ''' </summary>
    Public Sub New(viewport As vp_Viewport, r As Double, p As vp_Point)
        MyBase.New(viewport)
        init(r)
        Move(p.X, p.Y)
    End Sub

    Public Property R As Double
        Get
            Return m_r
        End Get
        Set(value As Double)
            ' Setting R rebuilds every shape through init rather than only storing the value.
            init(value)
        End Set
    End Property

    Public Property P As vp_Point
        Get
            Return m_p
        End Get
        Set(value As vp_Point)
            ' Nothing is ignored, so the picture keeps its position.
            If value IsNot Nothing Then
                MoveTo(value.X, value.Y)
            End If
        End Set
    End Property

    Public Overrides Sub Move(x As Double, y As Double)
        ' P returns m_p, so these assignments update the stored point before the base move.
        P.X = x
        P.Y = y
        MyBase.Move(x, y)
    End Sub

    Private Sub init(r As Double)
        ' Clearing first keeps repeated init calls from the R setter from stacking shapes.
        Clear()
        ' Updating r value
        m_r = r

        ' Creating a filled circle to hide the design behind it
        Dim coverCircle As New vp_Circle()
        Add(coverCircle)

        ' Making the circle have the same background color as the Viewport
        coverCircle.SetValue(0.0, 0.0, r)
        ' Without a viewport or cover the circle falls back to white.
        If Viewport IsNot Nothing AndAlso
           Viewport.Cover IsNot Nothing Then
            coverCircle.FillColor = Viewport.Cover.BackColor
        Else
            coverCircle.FillColor = Color.White
        End If

        ' Creating the design
        Dim designPolygon = New vp_Polygon()
        Add(designPolygon)

        Dim scaleMini = New PointF(0, 0)
        Dim scaleElip1 = New PointF(1, -1)
        Dim path1 As Double = 225

        ' First arc, from 225 to 405 degrees in one-degree steps (181 points), with x = sin·r and
        ' y = cos·r. It runs through (−0.71r, −0.71r), (−r, 0) at 270 and (0, r) at 360 to (0.71r,
        ' 0.71r). scaleMini adds zero.
        While path1 <= 45 + 360
            designPolygon.NewPoint(Math.Sin(path1 * (Math.PI / 180)) * r + scaleMini.X, Math.Cos(path1 * (Math.PI / 180)) * r + scaleMini.Y)
            path1 += 1
        End While

        Dim path2 As Double = 180 - 151
        ' Second arc, traced backward from 29 to −120 degrees (150 points) with the same radius
        ' but shifted by scaleElip1 (1, −1). At 0 degrees the point is (1, r − 1).
        While path2 >= -120
            Dim avoidNegativeOne As Double = Math.Abs(315 - path2)
            Dim factor As Double = r
            designPolygon.NewPoint(Math.Sin(path2 * (Math.PI / 180)) * factor + scaleElip1.X, Math.Cos(path2 * (Math.PI / 180)) * factor + scaleElip1.Y)
            path2 += -1
        End While

        designPolygon.FillColor = System.Drawing.Color.Black
    End Sub

End Class
