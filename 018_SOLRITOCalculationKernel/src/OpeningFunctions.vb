' Runs the geometric checks for the openings around ST and stores each result as a flag on the
' opening objects. PL, ST, the opening list and InRs are fetched lazily from the calculation
' kernel's service lookup and cached in fields, so every method works on the same instances.
' Öff_Check_Kollision drives one pass: it resets each opening, runs the pairwise checks, then the
' per-opening checks, and for the DIN norms the chord-length check. Öffnung_LageDIN1045_Ok reads
' those flags afterwards, so it must run after that pass. ST.Fall selects which shape model each
' check uses.
Imports SOLRITO.Contracts
Imports SOLRITO.Project

Public Class OpeningFunctions

    ''' <summary>
    ''' _St, _PL, _InRS and _Öffnungen stay Nothing until the matching property first runs; after a
    ''' successful lookup the same instance is reused for this object's lifetime.
    ''' </summary>
    Private _St As clsSOLRITO_Stütze = Nothing
    Private _PL As clsSOLRITO_Platte = Nothing
    Private _InRS As clsSOLRITO_u = Nothing
    Private _Öffnungen As clsHDB_DATA_Öffnungen
    Private m_serviceContainer As IApplicationService
    ''' <summary>
    ''' Source of every lazy lookup below; the constructor only stores it, so no service has to be
    ''' resolvable while this object is being built.
    ''' </summary>
    Private m_calculationKernelService As CalculationKernelServices

    ''' <summary>
    ''' No lookups happen here; the first use of PL, ST, Öffnungen or InRs triggers them.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
        m_serviceContainer = serviceContainer
        m_calculationKernelService = calculationKernelService
    End Sub

    Private ReadOnly Property PL() As clsSOLRITO_Platte
        Get
            ' If() returns _PL when it is not Nothing, so GetService is called only until it
            ' yields an instance; a Nothing result is not cached and the lookup repeats on the
            ' next access. ST, Öffnungen and InRs follow the same pattern.
            _PL = If(_PL, m_calculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte)))
            Return _PL
        End Get
    End Property

    Private ReadOnly Property ST() As clsSOLRITO_Stütze
        Get
            _St = If(_St, m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze)))
            Return _St
        End Get
    End Property

    Private ReadOnly Property Öffnungen As clsHDB_DATA_Öffnungen
        Get
            ' Öffnungen is indexed from 1 to Count in every loop of this class.
            _Öffnungen = If(_Öffnungen, m_calculationKernelService.GetService(Of clsHDB_DATA_Öffnungen)(GetType(clsHDB_DATA_Öffnungen)))
            Return _Öffnungen
        End Get
    End Property


    Private ReadOnly Property InRs() As clsSOLRITO_u
        Get
            _InRS = If(_InRS, m_calculationKernelService.GetService(Of clsSOLRITO_u)(GetType(clsSOLRITO_u)))
            Return _InRS
        End Get
    End Property

#Region "Methoden:"

    ''' <summary>
    ''' Passes each opening in turn, together with ST, PL and the caller's ls and affin, to
    ''' InRs.Get_delta_ui with a fixed first argument of 2; with an empty list nothing is called.
    ''' </summary>
    Public Sub Öff_delta_ui(Optional ls As Double = 0, Optional affin As Boolean = True)
        For i As Integer = 1 To Öffnungen.Count
            InRs.Get_delta_ui(2, Öffnungen(i), ST, PL, ls, affin)
        Next i
    End Sub

    ''' <summary>
    ''' Same loop as Öff_delta_ui, but each opening goes to InRs.Get_delta_u0.
    ''' </summary>
    Public Sub Öff_delta_u0(Optional ls As Double = 0, Optional affin As Boolean = True)
        For i As Integer = 1 To Öffnungen.Count
            InRs.Get_delta_u0(2, Öffnungen(i), ST, PL, ls, affin)
        Next i
    End Sub

    ''' <summary>
    ''' Same loop as Öff_delta_ui, but each opening goes to InRs.Get_delta_ua.
    ''' </summary>
    Public Sub Öff_delta_ua(Optional ls As Double = 0, Optional affin As Boolean = True)
        For i As Integer = 1 To Öffnungen.Count
            InRs.Get_delta_ua(2, Öffnungen(i), ST, PL, ls, affin)
        Next i
    End Sub

    ''' <summary>
    ''' Must run before Öffnung_LageDIN1045_Ok and before any other reader of the opening flags,
    ''' because most checks below only ever set a flag to True and rely on the Reset loop to clear
    ''' the results of an earlier pass.
    ''' </summary>
    Public Sub Öff_Check_Kollision()
        Dim i As Integer, j As Integer

        'Check Kollisionen:
        '__________________
        For i = 1 To Öffnungen.Count
            Öffnungen(i).Reset()
        Next i

        ' Visits each unordered pair once with i < j, so the pairwise checks always see the lower
        ' index as Öff_1; with fewer than two openings this loop does nothing.
        For i = 1 To Öffnungen.Count - 1
            For j = i + 1 To Öffnungen.Count
                Kollision_Öffnungen(Öffnungen(i), Öffnungen(j))
                Kollision_Schnittwinkel(Öffnungen(i), Öffnungen(j))
                ' Effektiv_Winkel trims effSchnittwinkel in place, so later pairs work on ranges
                ' already trimmed by earlier pairs, and the result depends on the list order.
                Effektiv_Winkel(Öffnungen(i), Öffnungen(j))
            Next j
        Next i

        For i = 1 To Öffnungen.Count
            ' Öffnung_innerhalb15hm and Öffnung_hinter_Stütze set innerhalb15hm and
            ' Winkel_VOLLHINTER_Stütze, which Öffnung_GrMa_3 reads, so the chord check has to come
            ' after this loop.
            Kollision_Öffnung_Stütze(Öffnungen(i))
            Öffnung_in_5hmBereich(Öffnungen(i))
            Öffnung_ausserhalb_Decke(Öffnungen(i))
            Öffnung_hinter_Stütze(Öffnungen(i))
            Öffnung_innerhalb15hm(Öffnungen(i))
        Next i

        ' The chord-length check runs only for the DIN and POLEN_DIN norms; for any other norm
        ' GrMa_3 is not touched in this pass.
        If ((PL.norm = EnumDictionary.eNorm.DIN) Or (PL.norm = EnumDictionary.eNorm.POLEN_DIN)) Then
            Öffnung_GrMa_3()
        End If
    End Sub


    ''' <summary>
    ''' Trims overlapping effective angle ranges so that no angle is counted for two openings. The
    ''' code treats Alpha1 as the upper and Alpha2 as the lower bound, with deltaAlpha = Alpha1 -
    ''' Alpha2. A range lying wholly inside the other collapses to zero width at the other's upper
    ''' end; on a partial overlap only Öff_2 is trimmed.
    ''' </summary>
    Private Sub Effektiv_Winkel(ByVal Öff_1 As clsSOLRITO_Öffnung, ByVal Öff_2 As clsSOLRITO_Öffnung)
        Dim Alpha11, Alpha12, Alpha21, Alpha22 As Double

        Alpha11 = Öff_1.effSchnittwinkel.Alpha1
        Alpha12 = Öff_1.effSchnittwinkel.Alpha2
        Alpha21 = Öff_2.effSchnittwinkel.Alpha1
        Alpha22 = Öff_2.effSchnittwinkel.Alpha2


        ' Values above 360 lie in a second turn; when Öff_1 reaches into that turn and Öff_2 lies
        ' wholly below it, Öff_2 is lifted by 360 so both are compared in the same turn, and the
        ' same is done the other way round. Example: Öff_1 370..340 and Öff_2 20..0 become
        ' 370..340 and 380..360.
        If Alpha11 > 360 And Alpha22 + 360 <= Alpha11 Then
            Alpha21 += 360
            Alpha22 += 360
        ElseIf Alpha21 > 360 And Alpha12 + 360 <= Alpha21 Then
            Alpha11 += 360
            Alpha12 += 360
        End If

        ' Example of the third branch: Öff_1 100..60 and Öff_2 80..40; neither contains the other,
        ' and Alpha21 = 80 lies in 60..100, so Öff_2 becomes 60..40 with deltaAlpha 20. With the
        ' lifted pair 370..340 and 380..360 the fourth branch applies and Öff_2 becomes 380..370,
        ' deltaAlpha 10. Lifted values are written back, so stored angles can exceed 360.
        If Alpha11 <= Alpha21 And Alpha12 >= Alpha22 Then
            Öff_1.effSchnittwinkel.Alpha1 = Alpha21
            Öff_1.effSchnittwinkel.Alpha2 = Alpha21
            Öff_1.effSchnittwinkel.deltaAlpha = 0
        ElseIf Alpha21 <= Alpha11 And Alpha22 >= Alpha12 Then
            Öff_2.effSchnittwinkel.Alpha1 = Alpha11
            Öff_2.effSchnittwinkel.Alpha2 = Alpha11
            Öff_2.effSchnittwinkel.deltaAlpha = 0
        ElseIf Alpha21 > Alpha12 And Alpha21 <= Alpha11 Then
            Öff_2.effSchnittwinkel.Alpha1 = Alpha12
            Öff_2.effSchnittwinkel.Alpha2 = Alpha22
            Öff_2.effSchnittwinkel.deltaAlpha = Öff_2.effSchnittwinkel.Alpha1 - Öff_2.effSchnittwinkel.Alpha2
        ElseIf Alpha22 < Alpha11 And Alpha22 >= Alpha12 Then
            Öff_2.effSchnittwinkel.Alpha2 = Alpha11
            Öff_2.effSchnittwinkel.Alpha1 = Alpha21
            Öff_2.effSchnittwinkel.deltaAlpha = Öff_2.effSchnittwinkel.Alpha1 - Öff_2.effSchnittwinkel.Alpha2
        End If
    End Sub

    ''' <summary>
    ''' Marks both openings when their outlines touch or overlap; the flag is only ever set here,
    ''' never cleared. Each pairing of shapes goes to the rectangle–rectangle, circle–circle or
    ''' rectangle–circle test.
    ''' </summary>
    Private Sub Kollision_Öffnungen(ByVal Öff_1 As clsSOLRITO_Öffnung, ByVal Öff_2 As clsSOLRITO_Öffnung)
        If (Öff_1.Lochform = EnumDictionary.eLochform.eRechteck And Öff_2.Lochform = EnumDictionary.eLochform.eRechteck) Then
            If Kollision_Rechteck_Rechteck(Öff_1.MinX, Öff_1.MinY, Öff_1.maxX, Öff_1.MaxY, Öff_2.MinX, Öff_2.MinY, Öff_2.maxX, Öff_2.MaxY) Then
                Öff_1.Überschneidung_Öffnung = True
                Öff_2.Überschneidung_Öffnung = True
            End If
        ElseIf Öff_1.Lochform = EnumDictionary.eLochform.eKreis And Öff_2.Lochform = EnumDictionary.eLochform.eKreis Then
            ' Kollision_Kreis_Kreis takes diameters, so dx is passed here, while the
            ' rectangle–circle tests take Radius.
            If Kollision_Kreis_Kreis(Öff_1.xM, Öff_1.yM, Öff_1.dx, Öff_2.xM, Öff_2.yM, Öff_2.dx) Then
                Öff_1.Überschneidung_Öffnung = True
                Öff_2.Überschneidung_Öffnung = True
            End If
        ElseIf Öff_1.Lochform = EnumDictionary.eLochform.eRechteck Then
            If Kollision_Rechteck_Kreis(Öff_1.MinX, Öff_1.MinY, Öff_1.maxX, Öff_1.MaxY, Öff_2.xM, Öff_2.yM, Öff_2.Radius) Then
                Öff_1.Überschneidung_Öffnung = True
                Öff_2.Überschneidung_Öffnung = True
            End If
        Else
            ' Reached when the shapes differ and Öff_1 is not the rectangle, so the roles are
            ' swapped: Öff_2 supplies the rectangle and Öff_1 the circle.
            If Kollision_Rechteck_Kreis(Öff_2.MinX, Öff_2.MinY, Öff_2.maxX, Öff_2.MaxY, Öff_1.xM, Öff_1.yM, Öff_1.Radius) Then
                Öff_1.Überschneidung_Öffnung = True
                Öff_2.Überschneidung_Öffnung = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets Überschneidung_Stütze when the opening touches the outline of ST as modelled for
    ''' ST.Fall. Cases with a single test assign the result directly, so it can also become False;
    ''' fall8 only ever sets True, and an unlisted Fall leaves the flag unchanged.
    ''' </summary>
    Private Sub Kollision_Öffnung_Stütze(ByVal Öff As clsSOLRITO_Öffnung)
        Select Case ST.Fall
            ' These cases model ST as its bounding rectangle MinX..maxX by MinY..MaxY.
            Case "fall1", "fall2", "fall3", "fall4", "fall9"
                If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                    Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.maxX, ST.MaxY)
                Else
                    Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius)
                End If
            ' These cases model ST as a circle about (xM, yM) with diameter d, hence d for the
            ' circle–circle test and d / 2 as radius for the rectangle–circle test.
            Case "fall5", "fall6", "fall7"
                If Öff.Lochform = EnumDictionary.eLochform.eKreis Then
                    Öff.Überschneidung_Stütze = Kollision_Kreis_Kreis(ST.xM, ST.yM, ST.d, Öff.xM, Öff.yM, Öff.dx)
                Else
                    Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.xM, ST.yM, ST.d / 2)
                End If
            ' fall8 models ST as an L of two strips of width b along two edges of its bounding
            ' box; PL.Rand_Oben and PL.Rand_Links pick which two edges, and a hit on either strip
            ' sets the flag.
            Case "fall8"
                If PL.Rand_Oben Then
                    If PL.Rand_Links Then
                        'oben & links
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            ' Example: box 0..1 by 0..1 and b = 0.3 give the strips x 0..1, y
                            ' 0..0.3 and x 0.7..1, y 0..1.
                            If Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.maxX, ST.MinY + ST.b) Or Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b, ST.MinY, ST.maxX, ST.MaxY) Then Öff.Überschneidung_Stütze = True
                        Else
                            If Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.maxX, ST.MinY + ST.b, Öff.xM, Öff.yM, Öff.Radius) Or Kollision_Rechteck_Kreis(ST.maxX - ST.b, ST.MinY, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Then Öff.Überschneidung_Stütze = True
                        End If
                    Else
                        'oben & rechts
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.MinX + ST.b, ST.MaxY) Or Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.maxX, ST.MinY + ST.b) Then Öff.Überschneidung_Stütze = True
                        Else
                            If Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.MinX + ST.b, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.maxX, ST.MinY + ST.b, Öff.xM, Öff.yM, Öff.Radius) Then Öff.Überschneidung_Stütze = True
                        End If
                    End If
                Else
                    If PL.Rand_Links Then
                        'unten & links
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MaxY - ST.b, ST.maxX, ST.MaxY) Or Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b, ST.MinY, ST.maxX, ST.MaxY) Then Öff.Überschneidung_Stütze = True
                        Else
                            If Kollision_Rechteck_Kreis(ST.MinX, ST.MaxY - ST.b, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or Kollision_Rechteck_Kreis(ST.maxX - ST.b, ST.MinY, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Then Öff.Überschneidung_Stütze = True
                        End If
                    Else
                        'unten & rechts
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.MinX + ST.b, ST.MaxY) Or Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MaxY - ST.b, ST.maxX, ST.MaxY) Then Öff.Überschneidung_Stütze = True
                        Else
                            If Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.MinX + ST.b, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or Kollision_Rechteck_Kreis(ST.MinX, ST.MaxY - ST.b, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Then Öff.Überschneidung_Stütze = True
                        End If
                    End If
                End If
            ' fall10 models ST as a middle rectangle narrowed by b / 2 on both x sides plus two
            ' half-discs of radius b / 2 at mid height, facing 0° at the right end and 180° at the
            ' left end. Example: box 0..1.2 by 0..0.4 with b = 0.4 gives the rectangle x 0.2..1.0
            ' and half-disc centres (1.0, 0.2) and (0.2, 0.2).
            Case "fall10"
                If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                    Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX + ST.b / 2, ST.MinY, ST.maxX - ST.b / 2, ST.MaxY) Or _
                                             Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 0) Or _
                                             Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX + ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 180)
                Else
                    Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX + ST.b / 2, ST.MinY, ST.maxX - ST.b / 2, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or _
          Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.maxX - ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 0) Or _
          Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.MinX + ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 180)
                End If
            ' fall11 has one rounded end; the edge flags are tried in the order Oben, Links,
            ' Rechts, Unten and only the first True one is used. If none of them is set,
            ' Überschneidung_Stütze is left unchanged.
            Case "fall11"
                If PL.Rand_Oben = True Then
                    If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                        'Oben
                        '____
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY + ST.b / 2, ST.maxX, ST.MaxY) Or _
                                                   Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b / 2, ST.MinY + ST.b / 2, ST.b / 2, 270)
                    Else
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX, ST.MinY + ST.b / 2, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or _
            Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.maxX - ST.b / 2, ST.MinY + ST.b / 2, ST.b / 2, 270)
                    End If
                ElseIf PL.Rand_Links = True Then
                    If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                        'Linker Rand
                        '___________
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.maxX - ST.b / 2, ST.MaxY) Or _
                                                   Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 0)
                    Else
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.maxX - ST.b / 2, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or _
            Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.maxX - ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 0)
                    End If
                ElseIf PL.Rand_Rechts = True Then
                    If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                        'Rechter Rand
                        '____________
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX + ST.b / 2, ST.MinY, ST.maxX, ST.MaxY) Or _
                                                   Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX + ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 180)
                    Else
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX + ST.b / 2, ST.MinY, ST.maxX, ST.MaxY, Öff.xM, Öff.yM, Öff.Radius) Or _
            Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.MinX + ST.b / 2, ST.MinY + (ST.MaxY - ST.MinY) / 2, ST.b / 2, 180)
                    End If
                ElseIf PL.Rand_Unten = True Then
                    If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                        'Unterer Rand
                        '____________
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX, ST.MinY, ST.maxX, ST.MaxY - ST.b / 2) Or _
                                                   Kollision_Rechteck_Halbkreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.maxX - ST.b / 2, ST.MaxY - ST.b / 2, ST.b / 2, 90)
                    Else
                        Öff.Überschneidung_Stütze = Kollision_Rechteck_Kreis(ST.MinX, ST.MinY, ST.maxX, ST.MaxY - ST.b / 2, Öff.xM, Öff.yM, Öff.Radius) Or _
                                                    Kollision_Kreis_Halbkreis(Öff.xM, Öff.yM, Öff.Radius, ST.maxX - ST.b / 2, ST.MaxY - ST.b / 2, ST.b / 2, 90)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets ausserhalb_5hm when the opening does not reach the zone built from PL's points for
    ''' rectangular cases or from the ring of width hm5 around a round ST. The result is the negated
    ''' collision test, so touching the zone boundary counts as inside.
    ''' </summary>
    Private Sub Öffnung_in_5hmBereich(ByVal Öff As clsSOLRITO_Öffnung)
        Select Case ST.Fall
            ' PL.P(1) is passed as the minimum corner and PL.P(3) as the maximum corner, the order
            ' the rectangle tests assume.
            Case "fall1", "fall2", "fall3", "fall4", "fall9", "fall10"
                If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                    Öff.ausserhalb_5hm = Not (Kollision_Rechteck_Rechteck(PL.P(1).X, PL.P(1).Y, PL.P(3).X, PL.P(3).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY))
                Else
                    Öff.ausserhalb_5hm = Not (Kollision_Rechteck_Kreis(PL.P(1).X, PL.P(1).Y, PL.P(3).X, PL.P(3).Y, Öff.xM, Öff.yM, Öff.Radius))
                End If
            ' For a round ST the zone is a circle of radius d / 2 + hm5; Kollision_Kreis_Kreis
            ' takes diameters, hence d + 2 * hm5 in the circle branch.
            Case "fall5", "fall6", "fall7"
                If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                    Öff.ausserhalb_5hm = Not (Kollision_Rechteck_Kreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.xM, ST.yM, ST.d / 2 + PL.hm5))
                Else
                    Öff.ausserhalb_5hm = Not (Kollision_Kreis_Kreis(ST.xM, ST.yM, ST.d + 2 * PL.hm5, Öff.xM, Öff.yM, Öff.dx))
                End If
            ' fall8 describes the zone as two rectangles built from PL.P(1) to PL.P(6), chosen by
            ' the edge flags. The flag is set only when the opening misses both rectangles, and
            ' this branch never sets it to False.
            Case "fall8"
                If PL.Rand_Oben = True Then
                    If PL.Rand_Links = True Then
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Not (Kollision_Rechteck_Rechteck(PL.P(1).X, PL.P(1).Y, PL.P(5).X, PL.P(5).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) And Not (Kollision_Rechteck_Rechteck(PL.P(5).X, PL.P(1).Y, PL.P(3).X, PL.P(3).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) Then Öff.ausserhalb_5hm = True
                        Else
                            If Not (Kollision_Rechteck_Kreis(PL.P(1).X, PL.P(1).Y, PL.P(5).X, PL.P(5).Y, Öff.xM, Öff.yM, Öff.Radius)) And Not (Kollision_Rechteck_Kreis(PL.P(5).X, PL.P(1).Y, PL.P(3).X, PL.P(3).Y, Öff.xM, Öff.yM, Öff.Radius)) Then Öff.ausserhalb_5hm = True
                        End If
                    Else
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Not (Kollision_Rechteck_Rechteck(PL.P(2).X, PL.P(2).Y, PL.P(6).X, PL.P(6).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) And Not (Kollision_Rechteck_Rechteck(PL.P(6).X, PL.P(2).Y, PL.P(4).X, PL.P(4).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) Then Öff.ausserhalb_5hm = True
                        Else
                            If Not (Kollision_Rechteck_Kreis(PL.P(2).X, PL.P(2).Y, PL.P(6).X, PL.P(6).Y, Öff.xM, Öff.yM, Öff.Radius)) And Not (Kollision_Rechteck_Kreis(PL.P(6).X, PL.P(2).Y, PL.P(4).X, PL.P(4).Y, Öff.xM, Öff.yM, Öff.Radius)) Then Öff.ausserhalb_5hm = True
                        End If
                    End If
                Else
                    If PL.Rand_Links = True Then
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Not (Kollision_Rechteck_Rechteck(PL.P(6).X, PL.P(6).Y, PL.P(1).X, PL.P(5).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) And Not (Kollision_Rechteck_Rechteck(PL.P(4).X, PL.P(4).Y, PL.P(2).X, PL.P(2).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) Then Öff.ausserhalb_5hm = True
                        Else
                            If Not (Kollision_Rechteck_Kreis(PL.P(6).X, PL.P(6).Y, PL.P(1).X, PL.P(5).Y, Öff.xM, Öff.yM, Öff.Radius)) And Not (Kollision_Rechteck_Kreis(PL.P(4).X, PL.P(4).Y, PL.P(2).X, PL.P(2).Y, Öff.xM, Öff.yM, Öff.Radius)) Then Öff.ausserhalb_5hm = True
                        End If
                    Else
                        If Öff.Lochform = EnumDictionary.eLochform.eRechteck Then
                            If Not (Kollision_Rechteck_Rechteck(PL.P(3).X, PL.P(3).Y, PL.P(4).X, PL.P(1).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) And Not (Kollision_Rechteck_Rechteck(PL.P(5).X, PL.P(5).Y, PL.P(1).X, PL.P(1).Y, Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY)) Then Öff.ausserhalb_5hm = True
                        Else
                            If Not (Kollision_Rechteck_Kreis(PL.P(3).X, PL.P(3).Y, PL.P(4).X, PL.P(1).Y, Öff.xM, Öff.yM, Öff.Radius)) And Not (Kollision_Rechteck_Kreis(PL.P(5).X, PL.P(5).Y, PL.P(1).X, PL.P(1).Y, Öff.xM, Öff.yM, Öff.Radius)) Then Öff.ausserhalb_5hm = True
                        End If
                    End If
                End If
            ' Other Fall values, fall11 among them, leave ausserhalb_5hm unchanged.
            Case Else
        End Select
    End Sub


#Region ""

    ''' <summary>
    ''' Sets ausserhalb_Decke when the opening crosses an edge of PL; the flag is only ever set to
    ''' True. Characters 1 to 4 of PL.Rand mark edges with "X": the tests pair position 1 with MinX
    ''' against P(1).X, 2 with maxX against P(2).X, 3 with MaxY against P(3).Y and 4 with MinY
    ''' against P(1).Y. In fall2, fall3, fall4 and fall7 an unmarked position makes the opposite
    ''' edge be tested instead.
    ''' </summary>
    Private Sub Öffnung_ausserhalb_Decke(ByVal Öff As clsSOLRITO_Öffnung)
        Select Case ST.Fall
            Case "fall2"
                ' Mid$ returns an empty string when PL.Rand is shorter than the position, so that
                ' character then counts as unmarked and the Else test runs.
                If Mid$(PL.Rand, 3, 1) = "X" Then
                    If Öff.MaxY > PL.P(3).Y Then Öff.ausserhalb_Decke = True
                Else
                    If Öff.MinY < PL.P(1).Y Then Öff.ausserhalb_Decke = True
                End If
            Case "fall3"
                If Mid$(PL.Rand, 1, 1) = "X" Then
                    If Öff.MinX < PL.P(1).X Then Öff.ausserhalb_Decke = True
                Else
                    If Öff.maxX > PL.P(2).X Then Öff.ausserhalb_Decke = True
                End If
            ' One edge in y and one edge in x are checked independently here, so either of them
            ' can set the flag.
            Case "fall4", "fall7"
                If Mid$(PL.Rand, 3, 1) = "X" Then
                    If Öff.MaxY > PL.P(3).Y Then Öff.ausserhalb_Decke = True
                Else
                    If Öff.MinY < PL.P(1).Y Then Öff.ausserhalb_Decke = True
                End If
                If Mid$(PL.Rand, 1, 1) = "X" Then
                    If Öff.MinX < PL.P(1).X Then Öff.ausserhalb_Decke = True
                Else
                    If Öff.maxX > PL.P(2).X Then Öff.ausserhalb_Decke = True
                End If
            ' Only the first marked position is tested; later marks in PL.Rand are ignored for
            ' these cases.
            Case "fall6", "fall9"
                If Mid$(PL.Rand, 1, 1) = "X" Then
                    If Öff.MinX < PL.P(1).X Then Öff.ausserhalb_Decke = True
                ElseIf Mid$(PL.Rand, 2, 1) = "X" Then
                    If Öff.maxX > PL.P(2).X Then Öff.ausserhalb_Decke = True
                ElseIf Mid$(PL.Rand, 3, 1) = "X" Then
                    If Öff.MaxY > PL.P(3).Y Then Öff.ausserhalb_Decke = True
                ElseIf Mid$(PL.Rand, 4, 1) = "X" Then
                    If Öff.MinY < PL.P(1).Y Then Öff.ausserhalb_Decke = True
                End If
            ' fall8 checks three limits per corner: two outer edges and, through PL.P(5), the
            ' notch, which fires only when the opening passes P(5) in both coordinates. Example
            ' for oben and links: P(5) = (2, 3), opening MinX 1.5 and MaxY 3.2 meet both
            ' conditions, so the flag is set.
            Case "fall8"
                If PL.Rand_Oben Then
                    If PL.Rand_Links Then
                        If Öff.MinX < PL.P(1).X Then Öff.ausserhalb_Decke = True
                        If Öff.MaxY > PL.P(3).Y Then Öff.ausserhalb_Decke = True
                        If Öff.MaxY > PL.P(5).Y And Öff.MinX < PL.P(5).X Then Öff.ausserhalb_Decke = True
                    Else
                        If Öff.maxX > PL.P(3).X Then Öff.ausserhalb_Decke = True
                        If Öff.MaxY > PL.P(1).Y Then Öff.ausserhalb_Decke = True
                        If Öff.MaxY > PL.P(5).Y And Öff.maxX > PL.P(5).X Then Öff.ausserhalb_Decke = True
                    End If
                Else
                    If PL.Rand_Links Then
                        If Öff.MinY < PL.P(1).Y Then Öff.ausserhalb_Decke = True
                        If Öff.MinX < PL.P(3).X Then Öff.ausserhalb_Decke = True
                        If Öff.MinY < PL.P(5).Y And Öff.MinX < PL.P(5).X Then Öff.ausserhalb_Decke = True
                    Else
                        If Öff.MinY < PL.P(3).Y Then Öff.ausserhalb_Decke = True
                        If Öff.maxX > PL.P(1).X Then Öff.ausserhalb_Decke = True
                        If Öff.MinY < PL.P(5).Y And Öff.maxX > PL.P(5).X Then Öff.ausserhalb_Decke = True
                    End If
                End If
            Case Else
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Tests a rectangle against a full circle given by centre and radius; touching counts as a
    ''' collision. Two quick tests come first, then each edge line is intersected with the circle
    ''' and the crossing points are checked against that edge's span.
    ''' </summary>
    Private Function Kollision_Rechteck_Kreis(ByVal Rechteck_MinX As Double, ByVal Rechteck_MinY As Double, ByVal Rechteck_MaxX As Double, ByVal Rechteck_MaxY As Double, ByVal Kreis_xM As Double, ByVal Kreis_yM As Double, ByVal Kreis_Radius As Double) As Boolean
        Dim _kollision = False
        Dim schnittP1 As Double, schnittP2 As Double, schnittP3 As Double, schnittP4 As Double    'Schnittspuntkoordinaten

        ' The first test compares the rectangle's centre with the circle; a rectangle lying wholly
        ' inside the circle has its centre inside too, so this covers containment. The second
        ' catches a circle centre inside the rectangle, closed at the min sides and open at the
        ' max sides.
        If Math.Sqrt(((Rechteck_MaxX + Rechteck_MinX) / 2 - Kreis_xM) ^ 2 + ((Rechteck_MaxY + Rechteck_MinY) / 2 - Kreis_yM) ^ 2) <= Kreis_Radius _
           Or (Rechteck_MinX <= Kreis_xM And Rechteck_MaxX > Kreis_xM And Rechteck_MinY <= Kreis_yM And Rechteck_MaxY > Kreis_yM) Then
            _kollision = True
        Else
            ' For the vertical edge x = MinX the roles are swapped: the circle's y is passed as
            ' the coordinate to solve for and its x as the fixed one, so the roots are the y
            ' values where the circle meets that line. Example: centre (0, 0), r = 5 and MinX = 3
            ' give y = -4 and 4, a hit if either lies in MinY..MaxY.
            If IsSchnitt_möglich(Kreis_yM, Kreis_xM, Rechteck_MinX, Kreis_Radius) Then
                schnittP1 = quadr_Gleichung(1, Kreis_yM, Kreis_xM, Rechteck_MinX, Kreis_Radius)
                schnittP2 = quadr_Gleichung(2, Kreis_yM, Kreis_xM, Rechteck_MinX, Kreis_Radius)

                ' Returns at the first edge that hits, so the later edge tests are skipped.
                If ((Rechteck_MinY <= schnittP1 And Rechteck_MaxY >= schnittP1) Or (Rechteck_MinY <= schnittP2 And Rechteck_MaxY >= schnittP2)) Then _kollision = True : Return _kollision
            End If

            If IsSchnitt_möglich(Kreis_yM, Kreis_xM, Rechteck_MaxX, Kreis_Radius) Then
                schnittP1 = quadr_Gleichung(1, Kreis_yM, Kreis_xM, Rechteck_MaxX, Kreis_Radius)
                schnittP2 = quadr_Gleichung(2, Kreis_yM, Kreis_xM, Rechteck_MaxX, Kreis_Radius)

                If ((Rechteck_MinY <= schnittP1 And Rechteck_MaxY >= schnittP1) Or (Rechteck_MinY <= schnittP2 And Rechteck_MaxY >= schnittP2)) Then _kollision = True : Return _kollision
            End If

            ' Horizontal edges use the plain argument order, so the roots are x values, checked
            ' against MinX..maxX.
            If IsSchnitt_möglich(Kreis_xM, Kreis_yM, Rechteck_MinY, Kreis_Radius) Then
                schnittP3 = quadr_Gleichung(1, Kreis_xM, Kreis_yM, Rechteck_MinY, Kreis_Radius)
                schnittP4 = quadr_Gleichung(2, Kreis_xM, Kreis_yM, Rechteck_MinY, Kreis_Radius)

                If ((Rechteck_MinX <= schnittP3 And Rechteck_MaxX >= schnittP3) Or (Rechteck_MinX <= schnittP4 And Rechteck_MaxX >= schnittP4)) Then _kollision = True : Return _kollision
            End If

            If IsSchnitt_möglich(Kreis_xM, Kreis_yM, Rechteck_MaxY, Kreis_Radius) Then
                schnittP3 = quadr_Gleichung(1, Kreis_xM, Kreis_yM, Rechteck_MaxY, Kreis_Radius)
                schnittP4 = quadr_Gleichung(2, Kreis_xM, Kreis_yM, Rechteck_MaxY, Kreis_Radius)

                If ((Rechteck_MinX <= schnittP3 And Rechteck_MaxX >= schnittP3) Or (Rechteck_MinX <= schnittP4 And Rechteck_MaxX >= schnittP4)) Then _kollision = True : Return _kollision
            End If
        End If

        Return _kollision
    End Function

    ''' <summary>
    ''' Both sizes are diameters; the circles collide when the centre distance is at most the mean
    ''' diameter. Example: centres 10 apart with diameters 8 and 12 give (8 + 12) / 2 = 10, which
    ''' counts as a collision.
    ''' </summary>
    Private Function Kollision_Kreis_Kreis(ByVal xM1 As Double, ByVal yM1 As Double, ByVal d1 As Double, ByVal xM2 As Double, ByVal yM2 As Double, ByVal d2 As Double) As Boolean
        Dim _kollision As Boolean
        _kollision = (Math.Sqrt((xM1 - xM2) ^ 2 + (yM1 - yM2) ^ 2) <= (d1 + d2) / 2)
        Return _kollision
    End Function

    ''' <summary>
    ''' Axis-aligned overlap test: on each axis one interval must contain an endpoint of the other,
    ''' and both axes must agree. Shared edges count, so x ranges 0..2 and 2..4 overlap at 2. Each
    ''' pair must be passed with min before max.
    ''' </summary>
    Private Function Kollision_Rechteck_Rechteck(ByVal MinX1 As Double, ByVal MinY1 As Double, ByVal MaxX1 As Double, ByVal MaxY1 As Double, ByVal MinX2 As Double, ByVal MinY2 As Double, ByVal MaxX2 As Double, ByVal MaxY2 As Double) As Boolean
        If ((MinX1 <= MinX2 And MaxX1 >= MinX2) Or (MinX1 <= MaxX2 And MaxX1 >= MaxX2) Or (MinX2 <= MinX1 And MaxX2 >= MinX1) Or (MinX2 <= MaxX1 And MaxX2 >= MaxX1)) And _
           ((MinY1 <= MinY2 And MaxY1 >= MinY2) Or (MinY1 <= MaxY2 And MaxY1 >= MaxY2) Or (MinY2 <= MinY1 And MaxY2 >= MinY1) Or (MinY2 <= MaxY1 And MaxY2 >= MaxY1)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tests a full circle against a half-disc whose round side faces HKreis_Winkel and which spans
    ''' HKreis_Winkel ± 90°. Only the direction of the circle's centre is compared with that window,
    ''' and the distance test subtracts the circle's radius from the centre distance.
    ''' </summary>
    Private Function Kollision_Kreis_Halbkreis(ByVal xM As Double, ByVal yM As Double, ByVal Radius As Double, ByVal HKreis_xM As Double, ByVal HKreis_yM As Double, ByVal HKreis_Radius As Double, ByVal HKreis_Winkel As Double) As Boolean
        Dim Abstand, Winkel_xy, Winkel_p1, Winkel_p2 As Double
        Abstand = Math.Sqrt((xM - HKreis_xM) ^ 2 + (yM - HKreis_yM) ^ 2) - Radius

        Winkel_xy = Functions.AtanGrad(xM - HKreis_xM, yM - HKreis_yM)
        Winkel_p1 = HKreis_Winkel - 90
        Winkel_p2 = HKreis_Winkel + 90
        ' When the lower window bound is at or below 0 (HKreis_Winkel 0 or 90), the window and
        ' every direction below 270 are moved up by 360 so the window no longer crosses 0°.
        ' Example for HKreis_Winkel 0: window 270..450; a direction of 30° becomes 390 and lies
        ' inside, 180° becomes 540 and does not.
        If Winkel_p1 < 0.001 Then
            Winkel_p1 += 360
            Winkel_p2 += 360
            If Winkel_xy < 270 Then Winkel_xy += 360

        End If
        If Abstand <= HKreis_Radius And Winkel_xy >= Winkel_p1 And Winkel_xy <= Winkel_p2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tests a rectangle against a half-disc in three stages: the corners when the rectangle's
    ''' centre lies within the full circle, then the disc centre inside the rectangle, then each
    ''' edge line's crossings with the circle, accepted only when their direction lies in the
    ''' half-disc's ± 90° window.
    ''' </summary>
    Private Function Kollision_Rechteck_Halbkreis(ByVal Rechteck_MinX As Double, ByVal Rechteck_MinY As Double, ByVal Rechteck_MaxX As Double, ByVal Rechteck_MaxY As Double, ByVal HKreis_xM As Double, ByVal HKreis_yM As Double, ByVal HKreis_Radius As Double, ByVal HKreis_Winkel As Double) As Boolean
        Dim _kollision As Boolean = False

        Dim schnittP1_y, schnittP2_y, schnittP1_x, schnittP2_x As Double
        Dim schnittP3_y, schnittP4_y, schnittP3_x, schnittP4_x As Double
        Dim schnittW2_1, schnittW2_2, schnittW2_3, schnittW2_4 As Double
        Dim Winkel_p1, Winkel_p2 As Double

        Dim ecke(3) As Double

        Winkel_p1 = HKreis_Winkel - 90
        Winkel_p2 = HKreis_Winkel + 90

        ' When the rectangle's centre lies within the radius, the direction of each corner is
        ' compared with the window and the first corner inside ends the test with True; otherwise
        ' the later stages still run.
        If Math.Sqrt(((Rechteck_MaxX + Rechteck_MinX) / 2 - HKreis_xM) ^ 2 + ((Rechteck_MaxY + Rechteck_MinY) / 2 - HKreis_yM) ^ 2) <= _
           HKreis_Radius Then
            'Die max. 4 Ecken des Rechtecks die noch innerhalb des Halbkreises liegen:
            ecke(0) = Functions.AtanGrad(Rechteck_MinX - HKreis_xM, Rechteck_MinY - HKreis_yM)
            ecke(1) = Functions.AtanGrad(Rechteck_MaxX - HKreis_xM, Rechteck_MinY - HKreis_yM)
            ecke(2) = Functions.AtanGrad(Rechteck_MaxX - HKreis_xM, Rechteck_MaxY - HKreis_yM)
            ecke(3) = Functions.AtanGrad(Rechteck_MinX - HKreis_xM, Rechteck_MaxY - HKreis_yM)
            ' Same wrap as in Kollision_Kreis_Halbkreis; the shifted window persists for the rest
            ' of the function, which is why the edge blocks assign shifted bounds instead of
            ' adding 360 again.
            If Winkel_p1 < 0.001 Then
                Winkel_p1 += 360
                Winkel_p2 += 360
                If ecke(0) < 270 Then ecke(0) += 360
                If ecke(1) < 270 Then ecke(1) += 360
                If ecke(2) < 270 Then ecke(2) += 360
                If ecke(3) < 270 Then ecke(3) += 360

            End If

            For i As Byte = 0 To 3
                If ecke(i) >= Winkel_p1 And ecke(i) <= Winkel_p2 Then
                    _kollision = True
                    Return _kollision
                End If
            Next i

        End If

        ' A disc centre inside the rectangle is a hit; as in Kollision_Rechteck_Kreis the min
        ' sides are closed and the max sides open.
        If (Rechteck_MinX <= HKreis_xM And Rechteck_MaxX > HKreis_xM And Rechteck_MinY <= HKreis_yM And Rechteck_MaxY > HKreis_yM) Then
            _kollision = True
        Else
            ' For the edge x = MinX the two y roots schnittP1_y and schnittP3_y come first; for
            ' each of them both x roots on the circle are computed, one of which lies on the edge,
            ' and the directions of both candidates are tested. The span check uses only the y
            ' roots.
            If IsSchnitt_möglich(HKreis_yM, HKreis_xM, Rechteck_MinX, HKreis_Radius) Then
                schnittP1_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, Rechteck_MinX, HKreis_Radius)
                schnittP1_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, schnittP1_y, HKreis_Radius)
                schnittP2_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, schnittP1_y, HKreis_Radius)

                schnittP3_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, Rechteck_MinX, HKreis_Radius)
                schnittP3_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, schnittP3_y, HKreis_Radius)
                schnittP4_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, schnittP3_y, HKreis_Radius)

                schnittW2_1 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_2 = Functions.AtanGrad(schnittP2_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_3 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP3_y - HKreis_yM)
                schnittW2_4 = Functions.AtanGrad(schnittP4_x - HKreis_xM, schnittP3_y - HKreis_yM)

                ' HKreis_Winkel + 270 and + 450 equal the bounds set at the top plus 360, so
                ' repeating this in each block cannot shift them twice.
                If HKreis_Winkel - 90 < 0.001 Then
                    Winkel_p1 = HKreis_Winkel + 270
                    Winkel_p2 = HKreis_Winkel + 450
                    If schnittW2_1 < 270 Then schnittW2_1 += 360
                    If schnittW2_2 < 270 Then schnittW2_2 += 360
                    If schnittW2_3 < 270 Then schnittW2_3 += 360
                    If schnittW2_4 < 270 Then schnittW2_4 += 360
                End If

                ' A hit needs a crossing y inside MinY..MaxY and at least one of its two candidate
                ' directions inside the window; And binds tighter than Or inside the inner
                ' parentheses.
                If ((Rechteck_MinY <= schnittP1_y And Rechteck_MaxY >= schnittP1_y And (schnittW2_1 >= Winkel_p1 And schnittW2_1 <= Winkel_p2 Or schnittW2_2 >= Winkel_p1 And schnittW2_2 <= Winkel_p2)) Or
                   (Rechteck_MinY <= schnittP3_y And Rechteck_MaxY >= schnittP3_y And (schnittW2_3 >= Winkel_p1 And schnittW2_3 <= Winkel_p2 Or schnittW2_4 >= Winkel_p1 And schnittW2_4 <= Winkel_p2))) Then _kollision = True : Return _kollision
            End If

            If IsSchnitt_möglich(HKreis_yM, HKreis_xM, Rechteck_MaxX, HKreis_Radius) Then
                schnittP1_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, Rechteck_MaxX, HKreis_Radius)
                schnittP1_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, schnittP1_y, HKreis_Radius)
                schnittP2_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, schnittP1_y, HKreis_Radius)

                schnittP3_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, Rechteck_MaxX, HKreis_Radius)
                schnittP3_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, schnittP3_y, HKreis_Radius)
                schnittP4_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, schnittP3_y, HKreis_Radius)

                schnittW2_1 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_2 = Functions.AtanGrad(schnittP2_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_3 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP3_y - HKreis_yM)
                schnittW2_4 = Functions.AtanGrad(schnittP4_x - HKreis_xM, schnittP3_y - HKreis_yM)

                If HKreis_Winkel - 90 < 0.001 Then
                    Winkel_p1 = HKreis_Winkel + 270
                    Winkel_p2 = HKreis_Winkel + 450
                    If schnittW2_1 < 270 Then schnittW2_1 += 360
                    If schnittW2_2 < 270 Then schnittW2_2 += 360
                    If schnittW2_3 < 270 Then schnittW2_3 += 360
                    If schnittW2_4 < 270 Then schnittW2_4 += 360
                End If
                If ((Rechteck_MinY <= schnittP1_y And Rechteck_MaxY >= schnittP1_y And (schnittW2_1 >= Winkel_p1 And schnittW2_1 <= Winkel_p2 Or schnittW2_2 >= Winkel_p1 And schnittW2_2 <= Winkel_p2)) Or
                   (Rechteck_MinY <= schnittP3_y And Rechteck_MaxY >= schnittP3_y And (schnittW2_3 >= Winkel_p1 And schnittW2_3 <= Winkel_p2 Or schnittW2_4 >= Winkel_p1 And schnittW2_4 <= Winkel_p2))) Then _kollision = True : Return _kollision
            End If

            ' Horizontal edges mirror the vertical ones: the x roots come first, then the y roots
            ' for each, and the span check uses the x roots.
            If IsSchnitt_möglich(HKreis_xM, HKreis_yM, Rechteck_MinY, HKreis_Radius) Then
                schnittP1_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, Rechteck_MinY, HKreis_Radius)
                schnittP1_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, schnittP1_x, HKreis_Radius)
                schnittP2_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, schnittP1_x, HKreis_Radius)

                schnittP3_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, Rechteck_MinY, HKreis_Radius)
                schnittP3_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, schnittP3_x, HKreis_Radius)
                schnittP4_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, schnittP3_x, HKreis_Radius)

                schnittW2_1 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_2 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP2_y - HKreis_yM)
                schnittW2_3 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP3_y - HKreis_yM)
                schnittW2_4 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP4_y - HKreis_yM)

                If HKreis_Winkel - 90 < 0.001 Then
                    Winkel_p1 = HKreis_Winkel + 270
                    Winkel_p2 = HKreis_Winkel + 450
                    If schnittW2_1 < 270 Then schnittW2_1 += 360
                    If schnittW2_2 < 270 Then schnittW2_2 += 360
                    If schnittW2_3 < 270 Then schnittW2_3 += 360
                    If schnittW2_4 < 270 Then schnittW2_4 += 360
                End If

                If ((Rechteck_MinX <= schnittP1_x And Rechteck_MaxX >= schnittP1_x And (schnittW2_1 >= Winkel_p1 And schnittW2_1 <= Winkel_p2 Or schnittW2_2 >= Winkel_p1 And schnittW2_2 <= Winkel_p2)) Or
                   (Rechteck_MinX <= schnittP3_x And Rechteck_MaxX >= schnittP3_x And (schnittW2_3 >= Winkel_p1 And schnittW2_3 <= Winkel_p2 Or schnittW2_4 >= Winkel_p1 And schnittW2_4 <= Winkel_p2))) Then _kollision = True : Return _kollision
            End If

            If IsSchnitt_möglich(HKreis_xM, HKreis_yM, Rechteck_MaxY, HKreis_Radius) Then
                schnittP1_x = quadr_Gleichung(1, HKreis_xM, HKreis_yM, Rechteck_MaxY, HKreis_Radius)
                schnittP1_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, schnittP1_x, HKreis_Radius)
                schnittP2_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, schnittP1_x, HKreis_Radius)

                schnittP3_x = quadr_Gleichung(2, HKreis_xM, HKreis_yM, Rechteck_MaxY, HKreis_Radius)
                schnittP3_y = quadr_Gleichung(1, HKreis_yM, HKreis_xM, schnittP3_x, HKreis_Radius)
                schnittP4_y = quadr_Gleichung(2, HKreis_yM, HKreis_xM, schnittP3_x, HKreis_Radius)

                schnittW2_1 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP1_y - HKreis_yM)
                schnittW2_2 = Functions.AtanGrad(schnittP1_x - HKreis_xM, schnittP2_y - HKreis_yM)
                schnittW2_3 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP3_y - HKreis_yM)
                schnittW2_4 = Functions.AtanGrad(schnittP3_x - HKreis_xM, schnittP4_y - HKreis_yM)

                If HKreis_Winkel - 90 < 0.001 Then
                    Winkel_p1 = HKreis_Winkel + 270
                    Winkel_p2 = HKreis_Winkel + 450
                    If schnittW2_1 < 270 Then schnittW2_1 += 360
                    If schnittW2_2 < 270 Then schnittW2_2 += 360
                    If schnittW2_3 < 270 Then schnittW2_3 += 360
                    If schnittW2_4 < 270 Then schnittW2_4 += 360
                End If

                If ((Rechteck_MinX <= schnittP1_x And Rechteck_MaxX >= schnittP1_x And (schnittW2_1 >= Winkel_p1 And schnittW2_1 <= Winkel_p2 Or schnittW2_2 >= Winkel_p1 And schnittW2_2 <= Winkel_p2)) Or
                   (Rechteck_MinX <= schnittP3_x And Rechteck_MaxX >= schnittP3_x And (schnittW2_3 >= Winkel_p1 And schnittW2_3 <= Winkel_p2 Or schnittW2_4 >= Winkel_p1 And schnittW2_4 <= Winkel_p2))) Then _kollision = True : Return _kollision
            End If
        End If

        Return _kollision
    End Function

    ''' <summary>
    ''' True when the line at Y lies no farther than r from the circle centre, measured across the
    ''' line. (2 * xM / 2) ^ 2 equals xM ^ 2, so the test reduces to (Y - yM) ^ 2 &lt;= r ^ 2, which
    ''' is the condition for quadr_Gleichung's discriminant not to be negative; callers check it
    ''' before solving.
    ''' </summary>
    Private Function IsSchnitt_möglich(ByVal xM As Double, ByVal yM As Double, ByVal Y As Double, ByVal r As Double) As Boolean
        Dim _ismöglich As Boolean
        _ismöglich = ((2 * xM / 2) ^ 2 >= xM ^ 2 + (Y - yM) ^ 2 - r ^ 2)
        Return _ismöglich
    End Function

    Private Function quadr_Gleichung(ByVal Kennung As Byte, ByVal xM As Double, ByVal yM As Double, ByVal Y As Double, ByVal r As Double) As Double
        Dim _xLsg As Double

        ' Solves t ^ 2 + p t + q = 0 for the circle (t - xM) ^ 2 + (Y - yM) ^ 2 = r ^ 2 along the
        ' line at Y. Example: xM 0, yM 0, Y 3, r 5 give p = 0 and q = -16, so the roots are -4 and
        ' 4.
        Dim p As Double = -2 * xM
        Dim q As Double = xM ^ 2 + (Y - yM) ^ 2 - r ^ 2

        Select Case Kennung
            Case 1
                ' Kennung 1 yields the smaller root and 2 the larger; any other value returns 0. A
                ' negative discriminant makes Math.Sqrt return NaN, and every comparison with NaN
                ' is false.
                _xLsg = -p / 2 - Math.Sqrt((p ^ 2 / 4) - q)
            Case 2
                _xLsg = -p / 2 + Math.Sqrt((p ^ 2 / 4) - q)
        End Select

        Return _xLsg
    End Function

    ''' <summary>
    ''' Marks both openings when their Schnittwinkel ranges overlap, using the same second-turn lift
    ''' and branch tests as Schnitt_Schnittwinkel, and sets Winkel_IM_Winkel on the opening whose
    ''' range lies inside the other's. Flags are only set to True.
    ''' </summary>
    Private Sub Kollision_Schnittwinkel(ByVal Öff_1 As clsSOLRITO_Öffnung, ByVal Öff_2 As clsSOLRITO_Öffnung)
        Dim Alpha11, Alpha12, Alpha21, Alpha22 As Double

        Alpha11 = Öff_1.Schnittwinkel.Alpha1
        Alpha12 = Öff_1.Schnittwinkel.Alpha2
        Alpha21 = Öff_2.Schnittwinkel.Alpha1
        Alpha22 = Öff_2.Schnittwinkel.Alpha2


        If Alpha11 > 360 And Alpha22 + 360 <= Alpha11 Then
            Alpha21 += 360
            Alpha22 += 360
        ElseIf Alpha21 > 360 And Alpha12 + 360 <= Alpha21 Then
            Alpha11 += 360
            Alpha12 += 360
        End If

        ' Öff_2's upper bound lies inside Öff_1; if Öff_1 also reaches down to Öff_2's lower
        ' bound, Öff_2 lies wholly inside Öff_1.
        If Alpha11 >= Alpha21 And Alpha12 <= Alpha21 Then
            Öff_1.Überschneidung_Winkel = True
            Öff_2.Überschneidung_Winkel = True

            If Alpha12 <= Alpha22 Then
                Öff_2.Winkel_IM_Winkel = True
            End If
        End If
        ' Öff_2's lower bound inside Öff_1 is an overlap as well.
        If Alpha11 >= Alpha22 And Alpha12 <= Alpha22 Then
            Öff_1.Überschneidung_Winkel = True
            Öff_2.Überschneidung_Winkel = True
        End If
        ' Öff_1 lies wholly inside Öff_2.
        If Alpha21 >= Alpha11 And Alpha22 <= Alpha11 And Alpha22 <= Alpha12 Then
            Öff_1.Überschneidung_Winkel = True
            Öff_2.Überschneidung_Winkel = True
            Öff_1.Winkel_IM_Winkel = True
        End If
    End Sub

    ''' <summary>
    ''' Public form of the angle-overlap test; ranges run from Alpha1 (upper) down to Alpha2
    ''' (lower), and the ByRef outputs report containment and the overlap width in degrees. The
    ''' angles are ByVal, so the second-turn lift does not reach the caller. The flags are only set
    ''' to True, so callers must pass them in as False.
    ''' </summary>
    Public Function Schnitt_Schnittwinkel(ByVal Öff_1_Alpha1 As Double, ByVal Öff_1_Alpha2 As Double, ByVal Öff_2_Alpha1 As Double, ByVal Öff_2_Alpha2 As Double,
                                          Optional ByRef W1_in_W2 As Boolean = False, Optional ByRef W2_in_W1 As Boolean = False,
                                          Optional ByRef ÜberschneidungsWinkel As Double = 0) As Boolean

        Schnitt_Schnittwinkel = False
        'Both Angles in 2nd Cycle "betrachten"
        '_____________________________________
        If (Öff_1_Alpha1 > 360 And Öff_2_Alpha2 + 360 <= Öff_1_Alpha1) Then
            Öff_2_Alpha1 += 360
            Öff_2_Alpha2 += 360
        ElseIf (Öff_2_Alpha1 > 360 And Öff_1_Alpha2 + 360 <= Öff_2_Alpha1) Then
            Öff_1_Alpha1 += 360
            Öff_1_Alpha2 += 360
        End If

        ' Example: range 1 100..60 and range 2 80..40: 80 lies in 60..100, 60 > 40 so no
        ' containment, the overlap is 80 - 60 = 20 and the later tests do not fire. With range 2
        ' 70..65 instead, 60 <= 65 sets W2_in_W1, the overlap is 70 - 65 = 5 and the function
        ' returns at once.
        If (Öff_1_Alpha1 >= Öff_2_Alpha1 And Öff_1_Alpha2 <= Öff_2_Alpha1) Then
            Schnitt_Schnittwinkel = True
            If Öff_1_Alpha2 <= Öff_2_Alpha2 Then
                W2_in_W1 = True
                ÜberschneidungsWinkel = Öff_2_Alpha1 - Öff_2_Alpha2
                Exit Function
            Else
                ÜberschneidungsWinkel = Öff_2_Alpha1 - Öff_1_Alpha2
            End If
        End If
        ' When this test also fires it overwrites the overlap width from the test above.
        If (Öff_1_Alpha1 >= Öff_2_Alpha2 And Öff_1_Alpha2 <= Öff_2_Alpha2) Then
            Schnitt_Schnittwinkel = True
            ÜberschneidungsWinkel = Öff_1_Alpha1 - Öff_2_Alpha2
        End If
        ' Range 1 lies wholly inside range 2, so the overlap is range 1's own width.
        If (Öff_2_Alpha1 >= Öff_1_Alpha1 And Öff_2_Alpha2 <= Öff_1_Alpha1 And Öff_2_Alpha2 <= Öff_1_Alpha2) Then
            Schnitt_Schnittwinkel = True
            W1_in_W2 = True
            ÜberschneidungsWinkel = Öff_1_Alpha1 - Öff_1_Alpha2
        End If
    End Function

    ''' <summary>
    ''' Sets Winkel_HINTER_Stütze when the opening's Schnittwinkel range overlaps the range from
    ''' InRs.WhS_E down to InRs.WhS_A, and Winkel_VOLLHINTER_Stütze when it also lies wholly inside
    ''' that range. For fall1, fall5 and fall10 both flags are left unchanged.
    ''' </summary>
    Private Sub Öffnung_hinter_Stütze(ByVal Öff As clsSOLRITO_Öffnung)
        Dim W1_in_W2 As Boolean
        Dim W2_in_W1 As Boolean

        If Not ST.Fall = "fall1" And Not ST.Fall = "fall5" And Not ST.Fall = "fall10" Then
            Öff.Winkel_HINTER_Stütze = Schnitt_Schnittwinkel(InRs.WhS_E, InRs.WhS_A, Öff.Schnittwinkel.Alpha1, Öff.Schnittwinkel.Alpha2, W1_in_W2, W2_in_W1)
            ' The local flags start False on every call, so W2_in_W1 reflects only this
            ' comparison; Winkel_VOLLHINTER_Stütze is written only when an overlap was found.
            If Öff.Winkel_HINTER_Stütze Then Öff.Winkel_VOLLHINTER_Stütze = W2_in_W1
        End If
    End Sub

    ''' <summary>
    ''' Asks the user to confirm a delta alpha that reaches the limit for ST.Fall and returns 1 if
    ''' the user declines, else 0. cObjektString is converted with CSng, so it must be a number in
    ''' the current culture's format or the conversion throws.
    ''' </summary>
    Public Function aussparung_zugross(ByVal cObjektString As String) As Byte
        'cObjektstring =0,00(6 dig) bzw. =10,000(9 dig)
        Dim _zugross As Byte = 0
        Dim Deltalfa_zul As Byte

        ' Fall values not listed, such as fall10 and fall11, leave the limit at 0, so any
        ' non-negative value leads to the prompt.
        Select Case ST.Fall
            Case "fall1", "fall5"
                Deltalfa_zul = 180
            Case "fall2", "fall3", "fall6", "fall8", "fall9"
                Deltalfa_zul = 90
            Case "fall4", "fall7"
                Deltalfa_zul = 45
        End Select

        ' The test is >=, so a value equal to the limit also prompts: for fall4, 45 prompts and
        ' 44.9 does not.
        If CSng(cObjektString) >= Deltalfa_zul Then
            If MsgBox(My.Resources.ATTENTION & " !" & vbLf & "delta alpha = " & cObjektString & "°" & " > " & Deltalfa_zul & "°, " &
                      My.Resources.IsTooBigForTheSelectedColumn & vbLf & My.Resources.Accept, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                _zugross = 1
            End If
        End If

        Return _zugross
    End Function

    ''' <summary>
    ''' Checks delta_Alfa against a plausible range derived from delta_ui and the sizes of ST and
    ''' PL; outside that range the user is asked to accept the value, and 1 is returned when they
    ''' decline, else 0.
    ''' </summary>
    Public Function Check_delta_ui_Alfa(ByVal delta_ui As Double, ByVal delta_Alfa As Double) As Byte
        Dim delta_alfa_max, delta_alfa_min As Double
        Dim _Falsch As Byte = 0

        Select Case ST.Fall
            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                ' Upper bound: twice the angle whose tangent is delta_ui over (b + hm), in
                ' degrees. Example: delta_ui 0.3, b 0.4 and hm 0.2 give 2 × atan(0.5) ≈ 53.1°.
                delta_alfa_max = Math.Atan(delta_ui / (ST.b + PL.hm)) * 180 / Math.PI * 2
                ' Lower bound: delta_ui taken as an arc length on the radius to a corner of the
                ' box enlarged by hm / 2, in degrees. With d = 0.4 as well the radius is sqrt(0.3²
                ' + 0.3²) ≈ 0.424 and the bound about 40.5°.
                delta_alfa_min = delta_ui * 180 / (Math.PI * Math.Sqrt((ST.b / 2 + PL.hm / 2) ^ 2 + (ST.d / 2 + PL.hm / 2) ^ 2))
            Case "fall5", "fall6", "fall7"
                ' For round cases the upper bound is the arc angle of delta_ui on a circle of
                ' diameter d + hm and the lower bound 95 % of it. Example: delta_ui 0.3, d 0.4 and
                ' hm 0.2 give 0.3 × 360 / (π × 0.6) ≈ 57.3° and a minimum of about 54.4°.
                delta_alfa_max = delta_ui * 360 / (Math.PI * (ST.d + PL.hm))
                delta_alfa_min = delta_alfa_max * 0.95
        End Select

        ' Other Fall values leave both bounds at 0, so any positive delta_Alfa reaches the first
        ' prompt. The value is narrowed to Single before comparing.
        If CSng(delta_Alfa) > delta_alfa_max Then
            If MsgBox(My.Resources.ATTENTION & " ! delta alpha = " & delta_Alfa & "° " & My.Resources.ExceedsThePossibleMaximalCorrespondingDelt &
                      Format(delta_alfa_max, " 0.0") & "°." & vbLf & My.Resources.Accept, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                _Falsch = 1
            End If
        ElseIf CSng(delta_Alfa) < delta_alfa_min Then
            If MsgBox(My.Resources.ATTENTION & " ! delta alpha = " & delta_Alfa & "° " & My.Resources.IsLowerThanThePossibleMaximalCorresponding &
                      Format(delta_alfa_min, " 0.0") & "°." & vbLf & My.Resources.Accept, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                _Falsch = 1
            End If
        End If

        Return _Falsch
    End Function

    ''' <summary>
    ''' Sets innerhalb15hm when the opening touches a band of 1.5 hm around ST: the bounding box
    ''' grown by that amount on every side, or a circle of diameter c + 3 hm for round cases. Other
    ''' Fall values leave the flag unchanged.
    ''' </summary>
    Private Sub Öffnung_innerhalb15hm(ByVal Öff As clsSOLRITO_Öffnung)
        Dim R As Double

        Select Case ST.Fall
            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                R = 1.5 * PL.hm
                ' Circular openings use dx / 2 as radius here. Example: a box 0..0.4 on both axes
                ' with hm 0.2 gives R = 0.3 and a band box of -0.3..0.7.
                If Öff.Lochform = EnumDictionary.eLochform.eKreis Then
                    Öff.innerhalb15hm = Kollision_Rechteck_Kreis(ST.MinX - R, ST.MinY - R, ST.maxX + R, ST.MaxY + R, Öff.xM, Öff.yM, Öff.dx / 2)
                Else
                    Öff.innerhalb15hm = Kollision_Rechteck_Rechteck(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.MinX - R, ST.MinY - R, ST.maxX + R, ST.MaxY + R)
                End If
            Case "fall5", "fall6", "fall7"
                ' Cal_C runs first so that ST.c is current before the band is built from it.
                ST.Cal_C()
                If Öff.Lochform = EnumDictionary.eLochform.eKreis Then
                    Öff.innerhalb15hm = Kollision_Kreis_Kreis(ST.xM, ST.yM, ST.c + 3 * PL.hm, Öff.xM, Öff.yM, Öff.dx)
                Else
                    Öff.innerhalb15hm = Kollision_Rechteck_Kreis(Öff.MinX, Öff.MinY, Öff.maxX, Öff.MaxY, ST.xM, ST.yM, ST.c / 2 + 1.5 * PL.hm)
                End If
        End Select
    End Sub

    ''' <summary>
    '''   Setzt "GrMa_3" True für die Öffnungen innerhalb 1,5 hm, deren Schnittlänge größer als c/3 ist.
    ''' </summary>
    ''' <remarks>Statt "c" wird "c/3" verwendet</remarks>
    Public Function Öffnung_GrMa_3() As Boolean

        Öffnung_GrMa_3 = False

        ' Refreshes ST.c before the loop reads it, since Öff_Check_Kollision calls this without a
        ' prior Cal_C.
        ST.Cal_C()

        For i As Integer = 1 To Öffnungen.Count
            If Öffnungen(i).innerhalb15hm And Not Öffnungen(i).Winkel_VOLLHINTER_Stütze Then
                ' Chord between the opening's Schnittwinkel points (x01, y01) and (x02, y02).
                ' Example: (0, 0) and (0.3, 0.4) give 0.5, which exceeds c / 3 = 0.4 for c = 1.2.
                ' The flag and the return value are only set to True, so the return value tells
                ' whether any opening was flagged.
                If Math.Sqrt((Öffnungen(i).Schnittwinkel.x02 - Öffnungen(i).Schnittwinkel.x01) ^ 2 +
                (Öffnungen(i).Schnittwinkel.y02 - Öffnungen(i).Schnittwinkel.y01) ^ 2) > ST.c / 3 Then
                    Öffnung_GrMa_3 = True
                    Öffnungen(i).GrMa_3 = True
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Returns False when the qualifying openings near ST break the layout rules tested here. It
    ''' reads innerhalb15hm, Winkel_VOLLHINTER_Stütze, effSchnittwinkel and the overlap flags, so
    ''' Öff_Check_Kollision must run first. An opening qualifies when it lies in the 1.5 hm band and
    ''' is not wholly behind ST.
    ''' </summary>
    Public Function Öffnung_LageDIN1045_Ok() As Boolean
        Dim i As Integer,
            j As Integer, k As Integer

        Dim Öffnungsabstand As Double,
            Öffnungswinkel_Lang As Double,
            Alpha1 As Double, Alpha2 As Double,
            Alpha_gesamt As Double

        Dim [OF](4) As Boolean
        Dim Öff_In_SectorFill As Integer = 0

        'Grundmaterialsteifigkeit
        '========================

        Öffnung_LageDIN1045_Ok = True

        ' Counts the qualifying openings; the round-case rule below needs at least two of them.
        For i = 1 To Öffnungen.Count
            If Öffnungen(i).innerhalb15hm And Not Öffnungen(i).Winkel_VOLLHINTER_Stütze Then Öff_In_SectorFill += 1
        Next i

        Select Case ST.Fall
            Case "fall5", "fall6", "fall7" 'Säule rund
                ' j becomes the first and k the last qualifying index, so with three or more
                ' qualifying openings the ones between them are not compared.
                If Öff_In_SectorFill >= 2 Then
                    j = 0 : k = 0
                    For i = 1 To Öffnungen.Count
                        If Öffnungen(i).innerhalb15hm And Not Öffnungen(i).Winkel_VOLLHINTER_Stütze Then
                            If j = 0 Then
                                j = i
                            Else
                                k = i
                            End If
                        End If
                    Next i
                    ' Angles above 360 are brought back into the first turn; if j's upper bound
                    ' then lies beyond k's lower bound, it is moved one turn down so Alpha2 -
                    ' Alpha1 measures the gap going up from j to k.
                    Alpha1 = Öffnungen(j).effSchnittwinkel.Alpha1
                    If Alpha1 > 360 Then Alpha1 -= 360
                    Alpha2 = Öffnungen(k).effSchnittwinkel.Alpha2
                    If Alpha2 > 360 Then Alpha2 -= 360
                    If Alpha1 > Alpha2 Then Alpha1 -= 360

                    Öffnungswinkel_Lang = Math.Abs(Alpha2 - Alpha1)
                    ' The other way round: the full turn minus the first gap and both openings'
                    ' effective widths.
                    Alpha_gesamt = 360 - Öffnungswinkel_Lang - Öffnungen(k).effSchnittwinkel.deltaAlpha - Öffnungen(j).effSchnittwinkel.deltaAlpha

                    ' The shorter of the two gaps becomes an arc length on the circumference π d.
                    ' Example: d 0.4, j's Alpha1 100, k's Alpha2 200 and widths 20 and 30 give
                    ' gaps of 100 and 210, and π × 0.4 × 100 / 360 ≈ 0.35 < 0.4, so the result is
                    ' False.
                    If Öffnungswinkel_Lang <= Alpha_gesamt Then
                        Öffnungsabstand = Math.PI * ST.d * Öffnungswinkel_Lang / 360
                    Else
                        Öffnungsabstand = Math.PI * ST.d * Alpha_gesamt / 360
                    End If
                    ' Also fails when either of the two openings overlaps another opening.
                    If Öffnungsabstand < ST.d Or Öffnungen(j).Überschneidung_Öffnung Or Öffnungen(k).Überschneidung_Öffnung Then Öffnung_LageDIN1045_Ok = False

                End If
            Case Else
                For i = 0 To 4
                    [OF](i) = False
                Next i

                ' Each qualifying opening is given a sector from 1 to 4 by its position against
                ' ST's box and a third of ST's coordinates; later matches overwrite earlier ones.
                ' SektorRetangle indexes [OF], so it must lie in 0..4.
                For i = 1 To Öffnungen.Count
                    If Öffnungen(i).innerhalb15hm And Not Öffnungen(i).Winkel_VOLLHINTER_Stütze Then
                        If Öffnungen(i).MinX >= ST.maxX AndAlso (Öffnungen(i).MaxY <= ST.MaxY / 3 And Öffnungen(i).MinY >= ST.MinY / 3) Then Öffnungen(i).SektorRetangle = 1
                        If Öffnungen(i).MinY >= ST.MaxY AndAlso (Öffnungen(i).MinX >= ST.MinX / 3 And Öffnungen(i).maxX <= ST.maxX / 3) Then Öffnungen(i).SektorRetangle = 2
                        If Öffnungen(i).maxX <= ST.MinX AndAlso (Öffnungen(i).MaxY <= ST.MaxY / 3 And Öffnungen(i).MinY >= ST.MinY / 3) Then Öffnungen(i).SektorRetangle = 3
                        If Öffnungen(i).MaxY <= ST.MinY AndAlso (Öffnungen(i).MinX >= ST.MinX / 3 And Öffnungen(i).maxX <= ST.maxX / 3) Then Öffnungen(i).SektorRetangle = 4

                        ' If no sector test matched, the opening's existing SektorRetangle value
                        ' is the one marked.
                        [OF](Öffnungen(i).SektorRetangle) = True
                        If Öffnungen(i).Überschneidung_Winkel Then [OF](0) = True
                    End If
                Next i

                ' Fails when any qualifying opening has an angle overlap, marked in [OF](0), or
                ' when qualifying openings occupy both a sector from 1 or 3 and a sector from 2 or
                ' 4.
                If [OF](0) Or (([OF](1) Or [OF](3)) And ([OF](2) Or [OF](4))) Or (([OF](2) Or [OF](4)) And ([OF](1) Or [OF](3))) Then Öffnung_LageDIN1045_Ok = False

        End Select

    End Function

#End Region

End Class
