' Builds dimension annotations out of primitive viewport shapes: a linear dimension, an angular
' dimension and a moment symbol. Each one is a composite that adds its child lines, arcs and text
' to itself once in the constructor and repositions them on every SetValue call. The linear and
' angular classes work out their geometry in a simple local frame, rotate it into place, and fill
' the inherited label fields (numeric value, user text, alignment, text point and angle). Label
' content comes from the object's text-portrayal setting, or from the viewport's when the object
' defers to it. Move, Drive and Draw pass through to the base composite; the moment symbol also
' registers with the viewport's mouse handlers when click or hover editing is switched on.
Imports System.ComponentModel
Imports SellaVia.Windows.Forms
Imports SellaVia.ViewGraphic.Interfaces
Imports SellaVia.Math

''' <summary>
''' Dimensionierungs-Linie
''' </summary>
<Serializable()>
Public Class vp_Dimensional_Line
    Inherits vp_DimensionalObject

#Region "Klassen Variable"

#Region "Geometrie Objecte"

    'verwendete Geo-Objecte
    Private Linie(5) As vp_Line

#End Region

#Region "Properties"

    Private _LeftOpen As Boolean = False
    Private _RightOpen As Boolean = False
    Private _WithArrow As Boolean = False
    ''' <summary>
    ''' Two short strokes per side that form an arrow head at each end of the extended dimension
    ''' line; they are shown only through SetArrowVisible.
    ''' </summary>
    Private _LeftArrow(1) As vp_Line
    Private _RightArrow(1) As vp_Line
    ''' <summary>
    ''' Read only by Draw, which may turn a centred label that is wider than the drawn dimension
    ''' line.
    ''' </summary>
    Private _AllowAutoTextRotation As Boolean = True    'Automatisches drehen des Text (wenn ncht in die Linie passend)
    Private _StartPoint As vp_Point = New vp_Point
    Private _EndPoint As vp_Point = New vp_Point
    ''' <summary>
    ''' Running sum, in degrees, of every angle passed to Drive; Draw converts it to radians when it
    ''' turns a label that does not fit.
    ''' </summary>
    Private _DriveAngle As Double = 0.0
    ''' <summary>
    ''' Excluded from serialization; SetHightLighting rebuilds it on its next call, so after
    ''' deserialization it starts as Nothing.
    ''' </summary>
    <NonSerialized()> Private _HighlightFont As Font

    ''' <summary>
    ''' Optional hook applied to the measured length before Viewport.Format builds the numeric
    ''' label; when Nothing, the raw length is formatted.
    ''' </summary>
    Public SpecialRoundingRule As Func(Of Double, Double)

#End Region

#End Region

#Region "Eigenschaften"

    Public Property TextOverline As Boolean
        Get
            Return mDLText.Overline
        End Get
        Set(value As Boolean)
            mDLText.Overline = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live label object itself, so changes made to it show directly in the drawn
    ''' dimension until the next SetValue overwrites position, text and angle.
    ''' </summary>
    Public ReadOnly Property Text As vp_Text
        Get
            Return mDLText
        End Get
    End Property

    ''' <summary>Gibt an, ob eine automatische Rotation des Textes erlaubt ist</summary>
    Public Property AllowAutoTextRotation As Boolean
        Get
            Return _AllowAutoTextRotation
        End Get
        Set(ByVal value As Boolean)
            _AllowAutoTextRotation = value
        End Set
    End Property

    ''' <summary>Linie links offen</summary>
    Shadows Property LeftOpen As Boolean
        Get
            Return _LeftOpen
        End Get
        Set(ByVal value As Boolean)
            ' Linie(2) and Linie(4) are the left extension line and the left tick, so an open left
            ' side hides both; the guard skips work when the value does not change.
            If _LeftOpen <> value Then
                _LeftOpen = value
                Linie(2).Visible = Not value
                Linie(4).Visible = Not value
                SetArrowVisible()
            End If
        End Set
    End Property

    Shadows Property RightOpen As Boolean
        Get
            Return _RightOpen
        End Get
        Set(ByVal value As Boolean)
            If _RightOpen <> value Then
                _RightOpen = value
                ' Linie(3) and Linie(5) are the right extension line and right tick, mirroring
                ' LeftOpen.
                Linie(3).Visible = Not value
                Linie(5).Visible = Not value
                SetArrowVisible()
            End If
        End Set
    End Property

    Property WithArrow As Boolean
        Get
            Return _WithArrow
        End Get
        Set(ByVal value As Boolean)
            If _WithArrow <> value Then
                _WithArrow = value
                SetArrowVisible()
            End If
        End Set
    End Property

    ReadOnly Property StartPoint As vp_Point
        Get
            Return _StartPoint
        End Get
    End Property

    ReadOnly Property EndPoint As vp_Point
        Get
            Return _EndPoint
        End Get
    End Property

#End Region

#Region "Konstruktoren"

    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)

        Dim i As Int32

        ' Six parts, filled in by SetValue: 0 is a hidden reference copy of the dimension line, 1
        ' the dimension line extended past both ends, 2 and 3 the extension lines, and 4 and 5 the
        ' ticks. Adding them to the composite lets the base class draw, move and rotate them.
        For i = 0 To Linie.GetUpperBound(0)
            Linie(i) = New vp_Line
            Me.Add(Linie(i))
            Linie(i).LineColor = Color.Red
            Linie(i).DXFColor = 1
        Next

        ' Both arrow arrays have the same upper bound, so one loop creates the left and right
        ' strokes together.
        For i = 0 To _LeftArrow.GetUpperBound(0)
            _LeftArrow(i) = New vp_Line
            Me.Add(_LeftArrow(i))
            _LeftArrow(i).LineColor = Color.Red
            _LeftArrow(i).DXFColor = 1
            _RightArrow(i) = New vp_Line
            Me.Add(_RightArrow(i))
            _RightArrow(i).LineColor = Color.Red
            _RightArrow(i).DXFColor = 1
        Next

        ' Both side flags start False, so this call begins with all arrow strokes hidden.
        SetArrowVisible()
    End Sub

#End Region

#Region "Methoden"

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String)
        ' Shortcut for a centred label on a standard-type line.
        SetValue(AX, AY, EX, EY, Text, vp_DimensionalObject.DL_TextAlign.eDLText_Center, vp_DimensionalObject.DL_Typ.eDLTyp_Standard)
    End Sub

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String, ByVal TextAlign As vp_DimensionalObject.DL_TextAlign)
        SetValue(AX, AY, EX, EY, Text, TextAlign, vp_DimensionalObject.DL_Typ.eDLTyp_Standard)
    End Sub

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String, ByVal TextAlign As vp_DimensionalObject.DL_TextAlign, ByVal Typ As vp_DimensionalObject.DL_Typ)
        Dim LinienWinkel, LinienLaenge As Double, i As Byte
        Dim PTemp(15) As PointF
        Dim Winkel180 As Boolean
        Dim WinkelKorrekturFaktor As Double
        Dim procSet As vp_Viewport.eTextPortrayal
        Dim MText As String
        Dim _WinkelBack As Double

        _StartPoint.X = AX
        _StartPoint.Y = AY

        _EndPoint.X = EX
        _EndPoint.Y = EY

        mText_Text = Text
        mDL_Typ = Typ
        mDL_TextAlign = TextAlign

        'Linienwinkel berechnen, negative Winkel werden auf den Bereich 0 bis 2*Pi normiert
        LinienWinkel = System.Math.Atan2(EY - AY, EX - AX)
        ' Atan2 returns a value in (-π, π]; adding 2π maps it to [0, 2π), e.g. a line pointing
        ' straight down, -π/2, becomes 1.5π.
        If LinienWinkel < 0 Then
            LinienWinkel += 2 * System.Math.PI
        End If


        'Textwinkel
        TextWinkel = System.Math.Atan2(EY - AY, EX - AX)
        ' Same angle as LinienWinkel, but kept separately because the next step may flip it for
        ' readability while LinienWinkel must stay the true direction used for the rotation.
        If TextWinkel < 0 Then
            'TextWinkel wird gegebenfalls auf positiven Winkelbereich normiert
            TextWinkel += 2 * System.Math.PI
        End If

        'Toleranzbereich für Winkelkorrektur des Textes
        WinkelKorrekturFaktor = 1.000001
        ' The factor widens the upper limit 1.5π slightly, so a line pointing exactly downward
        ' still counts as the flipped case despite rounding in Atan2.
        Winkel180 = False

        ' Lines pointing leftwards or downwards, with angles in (π/2, 1.5π], would give
        ' upside-down text, so π is subtracted. For example, from (10,0) to (0,0) Atan2 gives π,
        ' the text angle becomes 0, and Winkel180 records the flip for the alignment choice below.
        If TextWinkel > System.Math.PI / 2 And TextWinkel <= 1.5 * WinkelKorrekturFaktor * System.Math.PI Then
            TextWinkel = TextWinkel - System.Math.PI
            Winkel180 = True
        End If

        'Punktberechnung der Dimensionierungslinie
        LinienLaenge = ((EX - AX) ^ 2 + (EY - AY) ^ 2) ^ 0.5
        'Zahlenwert ermitteln


        If SpecialRoundingRule IsNot Nothing Then
            ' Euclidean length of A to E, e.g. (0,0) to (3,4) gives 5, which becomes the numeric
            ' label after the optional rounding hook.
            mText_Zahl = Viewport.Format(SpecialRoundingRule(LinienLaenge))
        Else
            mText_Zahl = Viewport.Format(LinienLaenge)
        End If

        'Angaben linke Linie von oben nach unten
        PTemp(1).X = AX
        ' All PTemp points are built as if the line ran along +X from A and are rotated about A
        ' afterwards. Point 1 is the left end of the dimension line, offset from A by ML_Abst plus
        ' ML_lo, and point 2 is the right end, LinienLaenge further along.
        PTemp(1).Y = AY - ML_Abst - ML_lo
        PTemp(2).X = AX + LinienLaenge
        PTemp(2).Y = PTemp(1).Y
        PTemp(3).X = AX
        ' Points 3 and 4 start the extension lines ML_Abst away from the measured points, and 5
        ' and 6 end them ML_lu beyond the dimension line.
        PTemp(3).Y = AY - ML_Abst
        PTemp(4).X = PTemp(2).X
        PTemp(4).Y = PTemp(3).Y
        PTemp(5).X = AX
        PTemp(5).Y = PTemp(1).Y - ML_lu
        PTemp(6).X = PTemp(2).X
        PTemp(6).Y = PTemp(5).Y
        ' Points 7 and 8 extend the dimension line by ML_lu past each end; Linie(1) and the arrow
        ' heads use them.
        PTemp(7).X = AX - ML_lu
        PTemp(7).Y = PTemp(1).Y
        PTemp(8).X = PTemp(2).X + ML_lu
        PTemp(8).Y = PTemp(1).Y
        'Abstimmung der Dimensionen ls
        PTemp(9).X = AX + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        ' Ticks are 45° slashes of total length ML_ls centred on points 1 and 2: each axis offset
        ' is (ls/2)/√2. For example, ML_ls = 2 gives an offset of about 0.707, and 9 to 11 spans
        ' (+0.707,+0.707) to (-0.707,-0.707), length 2.
        PTemp(9).Y = PTemp(1).Y + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        PTemp(10).X = PTemp(2).X + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        PTemp(10).Y = PTemp(9).Y
        PTemp(11).X = AX - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        PTemp(11).Y = PTemp(1).Y - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        PTemp(12).X = PTemp(2).X - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
        PTemp(12).Y = PTemp(11).Y

        Select Case mDL_Typ
            Case vp_DimensionalObject.DL_Typ.eDLTyp_LeftOpen
                ' For the left-open type, the left tick is shifted by 0.05, and the left extension
                ' line's endpoints 3 and 5 are moved onto the tick's two ends.
                PTemp(9).X = PTemp(9).X - 0.05
                PTemp(11).X = PTemp(11).X - 0.05
                PTemp(3).X = PTemp(9).X + 0.05
                PTemp(3).Y = PTemp(9).Y
                PTemp(5).X = PTemp(11).X + 0.05
                PTemp(5).Y = PTemp(11).Y
            Case vp_DimensionalObject.DL_Typ.eDLTyp_RightOpen

        End Select

        ' Label anchor point 13 defaults to the midpoint of the dimension line; left or right
        ' alignment moves it to the matching end.
        PTemp(13).X = PTemp(1).X + LinienLaenge / 2
        Select Case mDL_TextAlign
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Left
                If Winkel180 Then

                    ' A flipped label reads right to left along the line, so Near and Far are
                    ' swapped to keep the text on the chosen end.
                    mDLText.HorizontalAlignment = StringAlignment.Near
                Else
                    mDLText.HorizontalAlignment = StringAlignment.Far
                End If
                PTemp(13).X = PTemp(1).X
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Center
                mDLText.HorizontalAlignment = StringAlignment.Center
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Right
                If Winkel180 Then
                    mDLText.HorizontalAlignment = StringAlignment.Far
                Else
                    mDLText.HorizontalAlignment = StringAlignment.Near
                End If
                PTemp(13).X = PTemp(2).X
        End Select
        ' Uses the same flip range as the text angle, so the label is offset by ML_AbMt to the
        ' side that stays above the text after the flip.
        If LinienWinkel > System.Math.PI / 2 And LinienWinkel <= 1.5 * WinkelKorrekturFaktor * System.Math.PI Then
            'Winkel zwischen 180 und 360
            PTemp(13).Y = PTemp(1).Y - ML_AbMt
        Else
            'Winkel zwischen 0 und 180
            PTemp(13).Y = PTemp(1).Y + ML_AbMt
        End If


        'Zusatzpunkt für Linie 0
        PTemp(14).X = PTemp(3).X
        ' Points 14 and 15 are the unextended dimension line ends (same as 1 and 2 in X); they
        ' define the hidden Linie(0).
        PTemp(14).Y = PTemp(7).Y
        PTemp(15).X = PTemp(4).X
        PTemp(15).Y = PTemp(8).Y

        'Koordinaten Drehung
        For i = 1 To 15
            ' X is saved first because it is overwritten before the Y formula needs the original
            ' value. This is a standard rotation about A, e.g. with angle π/2 the point (AX+10,
            ' AY) becomes (AX, AY+10).
            _WinkelBack = PTemp(i).X
            'Winkel drehen
            PTemp(i).X = AX + (PTemp(i).X - AX) * System.Math.Cos(LinienWinkel) - (PTemp(i).Y - AY) * System.Math.Sin(LinienWinkel)
            PTemp(i).Y = AY + (_WinkelBack - AX) * System.Math.Sin(LinienWinkel) + (PTemp(i).Y - AY) * System.Math.Cos(LinienWinkel)
        Next

        ' Reassigns the alignment already stored at the start; the value is the same parameter.
        mDL_TextAlign = TextAlign

        TextPunkt.X = PTemp(13).X
        TextPunkt.Y = PTemp(13).Y

        procSet = Viewport.TextPortrayal
        ' A per-object setting overrides the viewport default unless it is ViewPort. The
        ' CType converts by numeric value, so both enums must give the same members the same
        ' numbers.
        If (mTextPortrayal <> eTextPortrayal.ViewPort) Then
            ' A per-object setting overrides the viewport default unless it is ViewPort. The CType
            ' converts by numeric value, so both enums must give the same members the same
            ' numbers.
            procSet = CType(mTextPortrayal, vp_Viewport.eTextPortrayal)
        End If

        MText = String.Empty
        ' Any other portrayal value leaves the label empty; TextAndNumber joins user text and
        ' number with no separator.
        Select Case procSet
            Case vp_Viewport.eTextPortrayal.Number
                MText = mText_Zahl
            Case vp_Viewport.eTextPortrayal.Text
                MText = mText_Text
            Case vp_Viewport.eTextPortrayal.TextAndNumber
                MText = mText_Text & mText_Zahl
        End Select

        ' The label is positioned and its text set first, and only then is its angle applied, so
        ' the angle is what remains on the label.
        mDLText.SetValue(TextPunkt.X, TextPunkt.Y, MText, Viewport.Font)
        mDLText.Angle = TextWinkel

        '###############################################################
        'Koordinaten dem SellaVia zuweisen
        Linie(0).SetValue(PTemp(14).X, PTemp(14).Y, PTemp(15).X, PTemp(15).Y)
        ' Linie(0) is never drawn, but Draw measures its screen length to decide whether the label
        ' fits, and SetBounds and the line-style getters read it.
        Linie(0).Visible = False

        Linie(1).SetValue(PTemp(7).X, PTemp(7).Y, PTemp(8).X, PTemp(8).Y)
        Linie(2).SetValue(PTemp(3).X, PTemp(3).Y, PTemp(5).X, PTemp(5).Y)
        Linie(3).SetValue(PTemp(4).X, PTemp(4).Y, PTemp(6).X, PTemp(6).Y)
        Linie(4).SetValue(PTemp(9).X, PTemp(9).Y, PTemp(11).X, PTemp(11).Y)
        Linie(5).SetValue(PTemp(10).X, PTemp(10).Y, PTemp(12).X, PTemp(12).Y)

        '#######################################################################
        'Pfeile
        _LeftArrow(0).SetValue(PTemp(7).X, PTemp(7).Y, PTemp(7).X + ML_lu, PTemp(7).Y + ML_lu / 2)
        ' Each arrow head is two strokes of length about ML_lu built in the unrotated direction at
        ' the rotated end point, then rotated about that end point by the line angle in degrees,
        ' so the head follows the line.
        _LeftArrow(1).SetValue(PTemp(7).X, PTemp(7).Y, PTemp(7).X + ML_lu, PTemp(7).Y - ML_lu / 2)
        Dim curAngle As Double = LinienWinkel * 180.0 / System.Math.PI
        _LeftArrow(0).Drive(Linie(1).StartPoint, curAngle)
        _LeftArrow(1).Drive(Linie(1).StartPoint, curAngle)

        _RightArrow(0).SetValue(PTemp(8).X, PTemp(8).Y, PTemp(8).X - ML_lu, PTemp(8).Y + ML_lu / 2)
        _RightArrow(1).SetValue(PTemp(8).X, PTemp(8).Y, PTemp(8).X - ML_lu, PTemp(8).Y - ML_lu / 2)
        ' Rotates about the stroke's own start point, which equals PTemp(8), the right end of
        ' Linie(1).
        _RightArrow(0).Drive(_RightArrow(0).StartPoint, curAngle)
        _RightArrow(1).Drive(_RightArrow(1).StartPoint, curAngle)

        '##########################################
        'wenn die Dimensionslinie nicht besteht, dann macht es auch nix, wenn sie nicht Visible geschaltet wird
        If (PTemp(3).X = PTemp(4).X And PTemp(3).Y = PTemp(4).Y) Then
            ' Start and end of the extension-line offsets coincide only for a zero-length line;
            ' the exact comparison hides such a dimension entirely.
            Visible = False
        Else
            Visible = True
        End If

        ' Bounds are rebuilt from the newly placed lines, so hit tests and redraw regions match
        ' the new geometry.
        SetBounds()

    End Sub

    'Overrides
    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        ' Linie(0) is transformed to screen coordinates so its drawn length can be compared with
        ' the measured label width.
        Dim _VPunktA As vp_Point
        Dim _VPunktE As vp_Point
        Dim _TextSize As SizeF
        Dim isRotated As Boolean = False

        Viewport.TransformPoint(Linie(0).StartPoint)
        Viewport.TransformPoint(Linie(0).EndPoint)

        _TextSize = mDLText.MeasureString(objG)
        ' Applies only to centred labels with auto-rotation enabled, whose text is wider than tall
        ' and more than 1.05 times the drawn dimension-line length; such a label is set to run
        ' bottom to top instead of along the line.
        If ((mDL_TextAlign = DL_TextAlign.eDLText_Center) AndAlso _AllowAutoTextRotation) And ((_TextSize.Width > _TextSize.Height) And _TextSize.Width > 1.05 * System.Math.Sqrt(((Linie(0).StartPoint.XDraw - Linie(0).EndPoint.XDraw) ^ 2) + ((Linie(0).StartPoint.YDraw - Linie(0).EndPoint.YDraw) ^ 2))) Then
            'kein roter Abstand vorhanden
            If ((TextWinkel + System.Math.PI / 2 >= System.Math.PI) And (TextWinkel + System.Math.PI / 2 <= 1.5 * System.Math.PI)) Then
                ' When the text angle lies between π/2 and π, the angle is replaced by the
                ' accumulated Drive rotation in radians plus the text angle minus π; isRotated
                ' notes that it must be restored.
                mDLText.Angle = _DriveAngle * System.Math.PI / 180.0 + TextWinkel - System.Math.PI
                isRotated = True
            End If
            mDLText.DirectionAlignment = vp_Text.DirectionTextAlign.BottomToTop
        Else
            mDLText.DirectionAlignment = vp_Text.DirectionTextAlign.LeftToRight
        End If

        MyBase.Draw(objG)

        If (isRotated) Then
            ' Puts back the text angle from SetValue, so the temporary turn affects only this draw
            ' and the next comparison starts from the same value.
            mDLText.Angle = TextWinkel
        End If

    End Sub

    ''' <summary>Setze die Pfeilsichtbarkeit</summary>
    Private Sub SetArrowVisible()
        'Linksoffen und Rechtsoffen waren vertauscht.
        'Linksoffen ist aber der rechte Teil der Linie "offen"
        'Rechtsoffen ist dementsprechend der linke Teil der Linie "offen"


        Dim i As Int32

        ' An arrow on a side is visible only when WithArrow is on and that side is open; with
        ' either flag off, the side keeps its tick and extension line instead.
        For i = 0 To _LeftArrow.GetUpperBound(0)
            _LeftArrow(i).Visible = _WithArrow And _LeftOpen
            _RightArrow(i).Visible = _WithArrow And _RightOpen
        Next

    End Sub

    ''' <summary>verlängere die Hilfslinie links um den Betrag dl</summary>
    ''' <param name="dl">Verlängerung der Hilfslinie links</param>
    Public Sub ExtendLeftHelpLine(dl As Double)
        ' Treats the extension line as a vector from its end point to its start point, rescales it
        ' to its old length plus dl, and moves only the start point. The end beyond the dimension
        ' line stays put, so a negative dl shortens the line from the measured side.
        Dim v1 As New Math.Vector2D(Linie(2).StartPoint.X, Linie(2).StartPoint.Y)
        Dim v2 As New Math.Vector2D(Linie(2).EndPoint.X, Linie(2).EndPoint.Y)
        Dim v0 As Math.Vector2D = v1 - v2
        Dim len As Double
        len = v0.Length
        v0.Normalize()
        v0 *= len + dl

        Linie(2).StartPoint.X = Linie(2).EndPoint.X + v0.X
        Linie(2).StartPoint.Y = Linie(2).EndPoint.Y + v0.Y
    End Sub

    ''' <summary>verlängere die Hilfslinie rechts um den Betrag dl</summary>
    ''' <param name="dl">Verlängerung der Hilfslinie rechts</param>
    Public Sub ExtendRightHelpLine(dl As Double)
        ' Same scheme as ExtendLeftHelpLine, applied to the right extension line Linie(3).
        Dim v1 As New Math.Vector2D(Linie(3).StartPoint.X, Linie(3).StartPoint.Y)
        Dim v2 As New Math.Vector2D(Linie(3).EndPoint.X, Linie(3).EndPoint.Y)
        Dim v0 As Math.Vector2D = v1 - v2
        Dim len As Double
        len = v0.Length
        v0.Normalize()
        v0 *= len + dl

        Linie(3).StartPoint.X = Linie(3).EndPoint.X + v0.X
        Linie(3).StartPoint.Y = Linie(3).EndPoint.Y + v0.Y
    End Sub

    ''' <summary>
    ''' Axis-aligned box over both endpoints of all six Linie entries, seeded with Linie(0)'s start;
    ''' arrow strokes and the label are not included. For example, lines spanning x 0..10 and y
    ''' -5..0 give X=0, Y=-5, Width=10, Height=5.
    ''' </summary>
    Protected Overrides Sub SetBounds()

        mBounds.X = Linie(0).StartPoint.X
        mBounds.Y = Linie(0).StartPoint.Y

        Dim __Right As Double = mBounds.X
        Dim __Bottom As Double = mBounds.Y

        For i As Int32 = 0 To Linie.GetUpperBound(0)
            mBounds.X = System.Math.Min(Linie(i).StartPoint.X, mBounds.X)
            mBounds.Y = System.Math.Min(Linie(i).StartPoint.Y, mBounds.Y)
            mBounds.X = System.Math.Min(Linie(i).EndPoint.X, mBounds.X)
            mBounds.Y = System.Math.Min(Linie(i).EndPoint.Y, mBounds.Y)

            __Right = System.Math.Max(Linie(i).StartPoint.X, __Right)
            __Bottom = System.Math.Max(Linie(i).StartPoint.Y, __Bottom)
            __Right = System.Math.Max(Linie(i).EndPoint.X, __Right)
            __Bottom = System.Math.Max(Linie(i).EndPoint.Y, __Bottom)
        Next

        mBounds.Width = __Right - mBounds.X
        mBounds.Height = __Bottom - mBounds.Y

    End Sub

    ''' <summary>Verschieberegion um Betrag dx</summary>
    ''' <param name="dx">Verschiebebetrag in x-Richtung</param>
    ''' <param name="dy">Verschiebebetrag in y-Richtung</param>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        ' The base class moves every added child; the bounds are then rebuilt from the moved
        ' lines.
        MyBase.Move(dx, dy)

        SetBounds()
    End Sub

    ''' <summary>Verschiebe die Region um Betrag dx, dy, dz</summary>
    ''' <param name="dx">Verschiebebetrag in x-Richtung</param>
    ''' <param name="dy">Verschiebebetrag in y-Richtung</param>
    ''' <param name="dz">Verschiebebetrag in z-Richtung</param>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        MyBase.Move(dx, dy, dz)

        SetBounds()
    End Sub

    ''' <summary>Drehe die Dimension um den Punkt DrivePoint um den Winkel Angle im Uhrzeigersinn</summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        ' The rotation is also added to _DriveAngle so Draw can account for it when it turns a
        ' label that does not fit.
        MyBase.Drive(DrivePoint, Angle)
        _DriveAngle += Angle

        SetBounds()
    End Sub

    ''' <summary>
    ''' Hit testing uses only the label, so hovering over the lines themselves never counts.
    ''' </summary>
    Public Overrides Function MouseOver(ByVal e As MouseEventArgs) As Boolean
        If Not Visible Then Return False
        Return mDLText.IsMouseOver(e)
    End Function

    ''' <summary>
    ''' Blue underlined text marks a highlighted state and black regular text a normal one.
    ''' </summary>
    Public Overrides Sub SetHightLighting(ByVal g As Graphics, ByVal hightLighting As Boolean)
        ' The new font is built from the label's current font before the previous highlight font
        ' is disposed, so the label never keeps a disposed font. Redrawing right away shows the
        ' change without waiting for a full repaint.
        Dim oldFont As Font = _HighlightFont
        If hightLighting Then
            mDLText.Color = Color.Blue
            _HighlightFont = New Font(mDLText.Font, FontStyle.Underline)
        Else
            mDLText.Color = Color.Black
            _HighlightFont = New Font(mDLText.Font, FontStyle.Regular)
        End If
        mDLText.Font = _HighlightFont
        If oldFont IsNot Nothing Then oldFont.Dispose()
        Draw(g)
    End Sub

    ''' <summary>
    ''' Reads the colour from Linie(0) and writes it to all six Linie entries; arrow strokes keep
    ''' their own colour. The fallback reads the default of a fresh vp_Line.
    ''' </summary>
    Public Property LineColor As Color
        Get
            If Not Linie Is Nothing AndAlso Linie.Length > 0 Then
                Return Linie(0).LineColor
            Else
                Return (New vp_Line()).LineColor
            End If
        End Get
        Set(value As Color)
            If Not Linie Is Nothing Then

                For Each L In Linie
                    L.LineColor = value
                Next

            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as LineColor, for line width: read from Linie(0), written to the six Linie
    ''' entries only.
    ''' </summary>
    Public Property LineWidth As cLineWith
        Get
            If Not Linie Is Nothing AndAlso Linie.Length > 0 Then
                Return Linie(0).LineWidth
            Else
                Return (New vp_Line()).LineWidth
            End If
        End Get
        Set(value As cLineWith)
            If Not Linie Is Nothing Then

                For Each L In Linie
                    L.LineWidth = value
                Next

            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for the dash style, which leaves the arrow strokes unchanged.
    ''' </summary>
    Public Property LineStyle As Drawing2D.DashStyle
        Get
            If Not Linie Is Nothing AndAlso Linie.Length > 0 Then
                Return Linie(0).LineStyle
            Else
                Return (New vp_Line()).LineStyle
            End If
        End Get
        Set(value As Drawing2D.DashStyle)
            If Not Linie Is Nothing Then

                For Each L In Linie
                    L.LineStyle = value
                Next

            End If
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Winkelbemaßungen
''' </summary>
<Serializable()>
Public Class vp_DimensionalAngle
    Inherits vp_DimensionalObject

#Region "Klassen Variable"

#Region "Geometrie Objecte Objecte"

    ''' <summary>
    ''' Four lines: 0 and 1 are the extension lines along the start and end directions, and 2 and 3
    ''' are the ticks on them.
    ''' </summary>
    Private Linie(3) As vp_Line
    ''' <summary>
    ''' Arc drawn between the two extension lines, slightly overshooting each one.
    ''' </summary>
    Private ArcSweep As vp_Arc

#End Region

#Region "Properties"

    ''' <summary>
    ''' .NET numeric format for the angle value; the default N1 gives one decimal place with
    ''' culture-dependent separators.
    ''' </summary>
    Private _FormatString As String = "N1"

#End Region

#End Region

#Region "Eigenschaften"

    Public Property FormatString As String
        Get
            Return _FormatString
        End Get
        Set(ByVal value As String)
            _FormatString = value
        End Set
    End Property

#End Region

#Region "Konstruktoren"

    ''' <summary>
    ''' All children are created once, coloured red with DXF colour 1, and added to the composite so
    ''' the base class draws and moves them; SetValue only repositions them.
    ''' </summary>
    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)

        Dim i As Int32

        'Objecte instanzieren
        For i = 0 To Linie.GetUpperBound(0)
            Linie(i) = New vp_Line
            Me.Add(Linie(i))
            Linie(i).LineColor = Color.Red
            Linie(i).DXFColor = 1
        Next

        ArcSweep = New vp_Arc
        Add(ArcSweep)
        ArcSweep.LineColor = Color.Red
        ArcSweep.DXFColor = 1

    End Sub

#End Region

#Region "Methoden"

    Public Overloads Sub SetValue(ByVal P0 As vp_Point, _
                                  ByVal PStart As vp_Point, ByVal PEnd As vp_Point, _
                                  ByVal BaseDistance As Double, ByVal Text As String)

        ' Shortcut for a centred label on a standard-type dimension.
        SetValue(P0, PStart, PEnd, BaseDistance, Text, vp_DimensionalObject.DL_TextAlign.eDLText_Center, vp_DimensionalObject.DL_Typ.eDLTyp_Standard)
    End Sub

    Public Overloads Sub SetValue(ByVal P0 As vp_Point, _
                                  ByVal PStart As vp_Point, ByVal PEnd As vp_Point, _
                                  ByVal BaseDistance As Double, ByVal Text As String, ByVal TextAlign As vp_DimensionalObject.DL_TextAlign)

        SetValue(P0, PStart, PEnd, BaseDistance, Text, TextAlign, vp_DimensionalObject.DL_Typ.eDLTyp_Standard)
    End Sub

    Public Overloads Sub SetValue(ByVal P0 As vp_Point, _
                                  ByVal PStart As vp_Point, ByVal PEnd As vp_Point, _
                                  ByVal BaseDistance As Double, ByVal Text As String, _
                                  ByVal Typ As vp_DimensionalObject.DL_Typ)

        SetValue(P0, PStart, PEnd, BaseDistance, Text, vp_DimensionalObject.DL_TextAlign.eDLText_Center, Typ)
    End Sub

    ''' <summary>Erstelle die Dimensionierungslinie</summary>
    ''' <param name="P0">Drehpunkt der Winkelermittlung</param>
    ''' <param name="PStart">Startpunkt der Winkelermittlung</param>
    ''' <param name="PEnd">Endpunkt der Winkelermittlung</param>
    ''' <param name="BaseDistance">Baseradius für die Winkelermittlung</param>
    ''' <param name="Text">Zu Ausgebender Text</param>
    ''' <param name="TextAlign">Ausrichtung des Textes</param>
    ''' <param name="Typ">Typ der Dimensionslinie</param>
    Public Overloads Sub SetValue(ByVal P0 As vp_Point, _
                                  ByVal PStart As vp_Point, ByVal PEnd As vp_Point, _
                                  ByVal BaseDistance As Double, _
                                  ByVal Text As String, ByVal TextAlign As vp_DimensionalObject.DL_TextAlign, _
                                  ByVal Typ As vp_DimensionalObject.DL_Typ)
        ' Both ray directions from P0 in degrees, in (-180, 180], via Atan2.
        Dim StartWinkel, EndWinkel As Double
        Dim MText As String

        'Neigung in Winkel
        StartWinkel = System.Math.Atan2(PStart.Y - P0.Y, PStart.X - P0.X) * 180 / System.Math.PI
        EndWinkel = System.Math.Atan2(PEnd.Y - P0.Y, PEnd.X - P0.X) * 180 / System.Math.PI

        mText_Text = Text
        mDL_Typ = Typ
        mDL_TextAlign = TextAlign

        'Linien zeichnen
        Linie(0).SetValue(P0.X + BaseDistance + ML_Abst, P0.Y, P0.X + BaseDistance + ML_Abst + ML_lo + ML_lu, P0.Y)
        ' Each extension line is built along +X, starting at radius BaseDistance + ML_Abst and
        ' running ML_lo + ML_lu outward, then rotated about P0 onto its ray.
        Linie(0).Drive(P0, StartWinkel)
        Linie(1).SetValue(P0.X + BaseDistance + ML_Abst, P0.Y, P0.X + BaseDistance + ML_Abst + ML_lo + ML_lu, P0.Y)
        Linie(1).Drive(P0, EndWinkel)
        ' Each tick is a 45° slash centred at radius BaseDistance + ML_Abst + ML_lo, where the arc
        ' crosses the extension line, spanning ML_ls/2 each way on both axes.
        Linie(2).SetValue(P0.X + BaseDistance + ML_Abst + ML_lo - ML_ls / 2, P0.Y + ML_ls / 2, _
                          P0.X + BaseDistance + ML_Abst + ML_lo + ML_ls / 2, P0.Y - ML_ls / 2)
        Linie(2).Drive(P0, StartWinkel)
        Linie(3).SetValue(P0.X + BaseDistance + ML_Abst + ML_lo - ML_ls / 2, P0.Y + ML_ls / 2, _
                          P0.X + BaseDistance + ML_Abst + ML_lo + ML_ls / 2, P0.Y - ML_ls / 2)
        Linie(3).Drive(P0, EndWinkel)
        'Bogen zeichnen

        Dim r As Double = BaseDistance + ML_Abst + ML_lo
        ' The angle in degrees whose arc length at radius r equals ML_lu, so the arc overshoots
        ' each extension line by ML_lu. For example, ML_lu = 5 and r = 50 give about 5.73°.
        Dim _b As Double = (180 * ML_lu) / (r * System.Math.PI)

        ' Maps both angles to [0, 360) so the sweep can be ordered.
        If (StartWinkel < 0) Then
            StartWinkel += 360
        End If
        If (EndWinkel < 0) Then
            EndWinkel += 360
        End If

        ' Keeps the sweep running from start up to end. For example, start 350 and end 10 become
        ' start -10 and end 10, a 20° sweep across the 0° direction.
        If (EndWinkel < StartWinkel) Then
            StartWinkel = StartWinkel - 360
        End If

        ' The arc sits at radius r through the tick centres, widened by _b at both ends.
        ArcSweep.SetValue(P0.X, P0.Y, r, StartWinkel - _b, EndWinkel + _b)


        'Text ausgeben
        TextPunkt.X = P0.X + BaseDistance + ML_Abst + ML_lo + ML_AbMt
        ' The label anchor is placed on +X at radius r + ML_AbMt, then rotated about P0 to the
        ' mid-sweep angle, e.g. midway between -10 and 10 is 0°. Here TextWinkel holds degrees,
        ' unlike in the linear class.
        TextPunkt.Y = P0.Y
        TextWinkel = (EndWinkel + StartWinkel) / 2

        Geo.DrivePoint_DEG(TextPunkt, New PointF(P0.X, P0.Y), TextWinkel)

        'Alignment
        Select Case mDL_TextAlign
            ' Unlike the linear dimension, the alignment does not depend on the text angle.
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Left
                mDLText.HorizontalAlignment = StringAlignment.Far
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Center
                mDLText.HorizontalAlignment = StringAlignment.Center
            Case vp_DimensionalObject.DL_TextAlign.eDLText_Right
                mDLText.HorizontalAlignment = StringAlignment.Near
        End Select

        'Text erzeugen
        Dim _Diff As Double = EndWinkel - StartWinkel
        ' The absolute sweep is formatted with FormatString plus a degree sign, e.g. 45 with N1
        ' and a period separator gives 45.0°.
        mText_Zahl = System.Math.Abs(_Diff).ToString(_FormatString) & "°"

        ' Same override rule as the linear dimension: the object's setting wins unless it is
        ' ViewPort, and the numeric cast requires both enums to agree.
        Dim procSet As vp_Viewport.eTextPortrayal
        procSet = Viewport.TextPortrayal
        If (mTextPortrayal <> eTextPortrayal.ViewPort) Then
            procSet = CType(mTextPortrayal, vp_Viewport.eTextPortrayal)
        End If

        MText = String.Empty
        Select Case procSet
            Case vp_Viewport.eTextPortrayal.Number
                MText = mText_Zahl
                ' A positive multiplier prefixes the number, e.g. mMultiplier 2 gives "2x 45.0°";
                ' in TextAndNumber mode the user text comes first with no separator.
                If (mMultiplier > 0) Then
                    MText = String.Format("{0}x {1}", mMultiplier, MText)
                End If
            Case vp_Viewport.eTextPortrayal.Text
                MText = mText_Text
            Case vp_Viewport.eTextPortrayal.TextAndNumber
                MText = mText_Text
                If (mMultiplier > 0) Then
                    MText = MText + String.Format("{0}x {1}", mMultiplier, mText_Zahl)
                Else
                    MText = MText + mText_Zahl
                End If
        End Select

        ' The label angle is the mid-sweep angle minus 90°, in radians, so the text runs along the
        ' arc; at a mid angle of 90° the text is horizontal.
        mDLText.SetValue(TextPunkt.X, TextPunkt.Y, MText, Viewport.Font)
        mDLText.Angle = (TextWinkel - 90) * System.Math.PI / 180

        ' Visible-Eigenschaft der Dimensions-Berandung setzen. 
        ' Diese wird ebenso gesetzt wie fuer lineare Bemassungen, basierend auf der Daten-Konsistenzpruefung.
        Visible = (_Diff <> 0)

    End Sub
    'overrides
    Public Overrides Function MouseOver(ByVal e As MouseEventArgs) As Boolean
    End Function

    Public Overrides Sub SetHightLighting(ByVal g As Graphics, ByVal hightLighting As Boolean)

    End Sub
#End Region

End Class
''' <summary> Modellierte den Moment an einem Punkt X,Y</summary>
Public Class vp_ArcMoment
    Inherits vp_PartPicture
    Implements IEditable

    ''' <summary>graph. Grundelemente</summary>
    Dim _Arc As vp_Arc
    ''' <summary> für die Momente</summary>
    Dim _Text As vp_Text
    ''' <summary>zum Zeichnen nötige Farbe</summary>
    Dim _LineColor As Color = Color.Blue
    ''' <summary> Traegt die Angabe des Moments</summary>
    Dim _line1 As vp_Line
    ''' <summary>Traegt die Angabe des Moments</summary>
    Dim _line2 As vp_Line
    ''' <summary> Mittelpunkt im Bogen</summary>
    Dim _MPoint As New vp_Point
    ''' <summary>
    ''' Identifier exposed through IEditable.ID; it is only stored here.
    ''' </summary>
    Dim _ID As String = String.Empty
    Dim _allowHightlighting As Boolean = True
    ''' <summary>
    ''' Hover and click start off, and their setters register this object with the viewport only on
    ''' a change.
    ''' </summary>
    Dim _allowMouseOver As Boolean = False
    Dim _allowMouseClick As Boolean = False
    ''' <summary>
    ''' Highlight font built by SetHightLighting and disposed when it is replaced on the next call.
    ''' </summary>
    Dim _HighlightFont As Font


    ''' <summary> Default Konstruktor</summary>
    ''' <param name="aViewport"> Defnition des Viewports</param>
    Public Sub New(ByVal aViewport As vp_Viewport)
        ' The viewport is set before anything else because SetValue reads its font and the mouse
        ' setters cast it to handler interfaces. Arc, text and two arrow strokes are added once as
        ' children.
        Viewport = aViewport
        _Arc = New vp_Arc
        Add(_Arc)
        _Text = New vp_Text
        Add(_Text)
        _line1 = New vp_Line
        Add(_line1)
        _line2 = New vp_Line
        Add(_line2)
    End Sub

    ''' <summary> Liefert den Mittelpunkt des Bogens</summary>
    ''' <returns>Mittelpunkt</returns>
    Public ReadOnly Property MPoint As vp_Point
        Get
            ' Arc centre kept separately from the children, because MoveTo measures its offset
            ' from it and Move shifts it itself.
            Return _MPoint
        End Get
    End Property

    ''' <summary>liefert den Text zurück</summary>
    ReadOnly Property Text As vp_Text
        Get
            Return _Text
        End Get
    End Property

    Public Property LineColor As Color
        Set(Value As Color)
            ' Uses reflection to set LineColor on every child whose type exposes such a property,
            ' skipping those that do not; nothing happens when the colour is unchanged.
            Dim pInf As System.Reflection.PropertyInfo
            If _LineColor <> Value Then
                _LineColor = Value
                For i As Int32 = 0 To List.Count - 1
                    pInf = List.Item(i).GetType.GetProperty("LineColor")
                    If Not pInf Is Nothing Then
                        pInf.SetValue(List.Item(i), _LineColor, Nothing)
                    End If
                Next
            End If
        End Set
        Get
            Return _LineColor
        End Get
    End Property

    Public Property LineWidth As cLineWith
        Set(Value As cLineWith)
            Dim pInf As System.Reflection.PropertyInfo
            ' Applies the width to every child that exposes LineWidth, with no change check.
            For i As Int32 = 0 To List.Count - 1
                pInf = List.Item(i).GetType.GetProperty("LineWidth")
                If Not pInf Is Nothing Then
                    pInf.SetValue(List.Item(i), Value, Nothing)
                End If
            Next
        End Set
        Get
            ' Returns the width of the first child exposing LineWidth, or Nothing when none does.
            Dim result As cLineWith = Nothing
            Dim pInf As System.Reflection.PropertyInfo
            For i As Int32 = 0 To List.Count - 1
                pInf = List.Item(i).GetType.GetProperty("LineWidth")
                If Not pInf Is Nothing Then
                    result = CType(pInf.GetValue(List.Item(i), Nothing), cLineWith)
                    Exit For
                End If
            Next
            Return result
        End Get
    End Property

    ''' <summary>Erzeugt den Moment</summary>
    ''' <param name="x">Mittelpunkt des Bogens in X</param>
    ''' <param name="y">Mittelpunkt des Bogens in Y </param>
    ''' <param name="r">Radius des Bogens</param>
    ''' <param name="text">Anzuzeigender Text</param>
    Public Sub SetValue(ByVal x As Double, ByVal y As Double, ByVal r As Double, ByVal text As String)
        ' Defaults to a left-turning moment.
        SetValue(x, y, r, text, False)
    End Sub


    ''' <summary>Erzeugt den Moment</summary>
    ''' <param name="x">Mittelpunkt des Bogens in X</param>
    ''' <param name="y">Mittelpunkt des Bogens in Y </param>
    ''' <param name="r">Radius des Bogens</param>
    ''' <param name="text">Anzuzeigender Text</param>
    ''' <param name="dextrorotatory">False = linksdrehend/True = rechtsdrehend</param>
    Public Sub SetValue(ByVal x As Double, ByVal y As Double, ByVal r As Double, ByVal text As String, ByVal dextrorotatory As Boolean)
        ' Arrow-head stroke size is a fifth of the radius, e.g. r = 10 gives strokes reaching 2
        ' units out on each axis.
        Dim w As Double = r / 5

        _MPoint.X = x
        _MPoint.Y = y
        ' Right-turning uses the 20° to 140° arc; left-turning uses 40° to 160°.
        If dextrorotatory Then
            _Arc.SetValue(x, y, r, 20, 140)
        Else
            _Arc.SetValue(x, y, r, 40, 160)
        End If
        _Arc.LineColor = _LineColor

        ' The text is centred above the arc at the top of the circle; Far vertical alignment
        ' places it relative to that point.
        _Text.SetValue(x, y + r, text, Viewport.Font)
        _Text.HorizontalAlignment = System.Drawing.StringAlignment.Center
        _Text.VerticalAlignment = System.Drawing.StringAlignment.Far

        ' Both strokes start at the circle's 0° point (x + r, y) and form a V opening toward -y,
        ' which is the arrow head before it is moved onto the arc.
        _line1.SetValue(x + r, y, x + r - w, y - w)
        _line1.LineColor = _LineColor
        _line2.SetValue(x + r, y, x + r + w, y - w)
        _line2.LineColor = _LineColor
        ' For left-turning, the head is rotated about the centre by 160°, the same angle as the
        ' arc's end. For right-turning, it is rotated by 20°, the arc's start angle, and then
        ' turned 180° about the arc's start point so it points the other way.
        If dextrorotatory = False Then
            _line1.Drive(_Arc.MPoint, 160)
            _line2.Drive(_Arc.MPoint, 160)
        Else
            _line1.Drive(_Arc.MPoint, 20)
            _line2.Drive(_Arc.MPoint, 20)
            _line1.Drive(_Arc.StartPoint, 180)
            _line2.Drive(_Arc.StartPoint, 180)
        End If
        ' Bounds are rebuilt after all children are placed.
        SetBounds()
    End Sub

    ''' <summary>Bewegt dx, dy und dz</summary>
    ''' <param name="dx">X-Differenz</param>
    ''' <param name="dy">Y-Differenz</param>
    ''' <param name="dz">Z-Differenz</param>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        MyBase.Move(dx, dy, dz)
        ' The centre point is not a child, so the base move does not shift it; without this step
        ' MoveTo would compute later offsets from a stale centre.
        Geo.Move(_MPoint, dx, dy, dz)
    End Sub

    ''' <summary>borg das Teil auf x und y</summary>
    ''' <param name="x">X-Koordinate</param>
    ''' <param name="y">Y-Koordinate</param>
    ''' <param name="z">Z-Koordinate</param>
    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' Turns an absolute target into a relative move, so the arc centre ends up at (x, y, z).
        Move(x - _MPoint.X, y - _MPoint.Y, z - _MPoint.Z)
    End Sub

#Region "IEditable-Eigenschaften"
    ''' <summary>
    ''' Editing is the same switch as mouse click, so both properties always report the same value.
    ''' </summary>
    <Category("Mouse"), DefaultValue(False)> _
    Property allowEdit As Boolean Implements IEditable.allowEdit
        Get
            Return Me.allowMouseClick
        End Get
        Set(value As Boolean)
            Me.allowMouseClick = value
        End Set
    End Property

    <Category("Mouse"), DefaultValue(False)> _
    Public Property allowMouseClick As Boolean Implements IEditable.allowMouseClick
        Get
            Return _allowMouseClick
        End Get
        Set(Value As Boolean)
            ' Registers with the viewport's click handler on enabling and removes itself on
            ' disabling, only when the value changes, so repeated sets do not add it twice. This
            ' relies on the viewport implementing IMouseClickHandler.
            If Value <> _allowMouseClick Then
                _allowMouseClick = Value
                Dim handler As IMouseClickHandler = Viewport
                If (_allowMouseClick) Then
                    handler.Add(Me)
                Else
                    handler.Remove(Me)
                End If
            End If
        End Set
    End Property

    <Category("Mouse"), DefaultValue(True), _
    Description("Wenn True wird das Element selektiert dargestellt")> _
    Public Property allowHightlighting As Boolean Implements IEditable.allowHightlighting
        Get
            Return _allowHightlighting
        End Get
        Set(Value As Boolean)
            ' Only stored here; unlike hover and click, it registers nothing with the viewport.
            _allowHightlighting = Value
        End Set
    End Property

    <Category("Mouse"), DefaultValue(False)> _
    Public Property allowMouseOver As Boolean Implements IEditable.allowMouseOver
        Get
            Return _allowMouseOver
        End Get
        Set(Value As Boolean)
            ' Same change-guarded registration as allowMouseClick, using the viewport as
            ' IMouseOverHandler.
            If Value <> _allowMouseOver Then
                _allowMouseOver = Value
                Dim handler As IMouseOverHandler = Viewport
                If (_allowMouseOver) Then
                    handler.Add(Me)
                Else
                    handler.Remove(Me)
                End If
            End If
        End Set
    End Property

    <Browsable(True), DefaultValue(CStr(Nothing)), Category("Design")>
    Public Property ID As String Implements IEditable.ID
        Get
            Return _ID
        End Get
        Set(Value As String)
            _ID = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Hit testing uses only the text, so the arc and arrow strokes do not react to the mouse.
    ''' </summary>
    Public Function MouseOver(e As MouseEventArgs) As Boolean Implements IEditable.MouseOver
        Return _Text.IsMouseOver(e)
    End Function

    Public Sub SetHightLighting(g As Graphics, hightLighting As Boolean) Implements IEditable.SetHightLighting
        ' Same scheme as the linear dimension: the new font is built from the current text font
        ' before the previous highlight font is disposed, then the symbol is redrawn at once.
        Dim oldFont As Font = _HighlightFont
        If (hightLighting) Then
            _Text.Color = Color.Blue
            _HighlightFont = New Font(_Text.Font, FontStyle.Underline)
        Else
            _Text.Color = Color.Black
            _HighlightFont = New Font(_Text.Font, FontStyle.Regular)
        End If
        _Text.Font = _HighlightFont
        If oldFont IsNot Nothing Then oldFont.Dispose()
        Draw(g)
    End Sub

    ''' <summary>liefert oder setzt die zugeordneten Tag-Daten</summary>
    Public Shadows Property Tag As Object Implements IEditable.Tag
        Get
            ' Passes straight through to the base Tag, so the interface and the base class share
            ' one value.
            Return MyBase.Tag
        End Get
        Set(ByVal Value As Object)
            MyBase.Tag = Value
        End Set
    End Property
End Class
