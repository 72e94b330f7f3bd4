' Computes how much of the section around a column lies inside the wedge between an opening's two
' Schnittwinkel angles, for several norm variants, and stores it in Öff.dui or Öff.dua. Each
' Get_delta_* routine first chooses the raw or the effective angle pair from Kennung. It then
' calls the matching SetValue_* routine and dispatches on the column case string. The case leads
' to Get_Sektor_ui (whose result is read back from Öff.dui), to two summed Get_Kreis_delta_ui
' parts, or to the corner geometry of getCornerCutSectionLength. The class-level mFall, the sector
' arrays and Öff.dui are shared scratch state between these calls.
Option Strict Off
Option Explicit On

Imports SOLRITO.Calculation.Contracts


Partial Public Class clsSOLRITO_u



#Region " Cutsection Circle/Rectangle"

    ''' <summary>
    ''' Builds a slope ±1 line through the point (XWertHV1PA, YWertHV1PA) in the quadrant chosen by
    ''' the class-level PL edge flags, not by a parameter. The line's intersections with the
    ''' horizontal edge at ±YWertRand and the vertical edge at ±XWertRand, plus the origin, form the
    ''' polyline. getCutSectionLength measures that polyline against the wedge spanned by Alpha1 and
    ''' Alpha2.
    ''' </summary>
    Private Function getCornerCutSectionLength(ByVal XWertHV1PA As Double, ByVal YWertHV1PA As Double, ByVal XWertRand As Double, ByVal YWertRand As Double, ByVal Schnittwinkel As clsSOLRITO_Schnittwinkel) As Double

        Dim pntAL, pntAR As SellaVia.Math.PointD
        Dim pntLL, pntLR As SellaVia.Math.PointD
        Dim pntBL, pntBR As SellaVia.Math.PointD
        Dim pntSV, pntS1, pntS2 As SellaVia.Math.PointD

        ' The four branches mirror one geometry into the quadrant of the free edges, flipping
        ' signs of x and y so the same construction serves top/bottom and left/right edges.
        If PL.Rand_Oben Then
            If PL.Rand_Links Then
                pntAL = New SellaVia.Math.PointD(XWertHV1PA, -YWertHV1PA)
                ' The +5/+5 offset only fixes the direction of the line. For example, (10,-10) and
                ' (15,-5) give slope 1; the other branches use ±5 pairs with slope 1 or -1.
                pntAR = New SellaVia.Math.PointD(XWertHV1PA + 5, -YWertHV1PA + 5)

                pntLL = New SellaVia.Math.PointD(-XWertRand, YWertRand)
                pntLR = New SellaVia.Math.PointD(0, YWertRand)

                pntBL = New SellaVia.Math.PointD(-XWertRand, YWertRand)
                pntBR = New SellaVia.Math.PointD(-XWertRand, 0)
            Else
                pntAL = New SellaVia.Math.PointD(-XWertHV1PA, -YWertHV1PA)
                pntAR = New SellaVia.Math.PointD(-XWertHV1PA - 5, -YWertHV1PA + 5)

                pntLL = New SellaVia.Math.PointD(XWertRand, YWertRand)
                pntLR = New SellaVia.Math.PointD(0, YWertRand)

                pntBL = New SellaVia.Math.PointD(XWertRand, YWertRand)
                pntBR = New SellaVia.Math.PointD(XWertRand, 0)
            End If
        Else
            If PL.Rand_Links Then
                pntAL = New SellaVia.Math.PointD(XWertHV1PA, YWertHV1PA)
                pntAR = New SellaVia.Math.PointD(XWertHV1PA - 5, YWertHV1PA + 5)

                pntLL = New SellaVia.Math.PointD(-XWertRand, -YWertRand)
                pntLR = New SellaVia.Math.PointD(0, -YWertRand)

                pntBL = New SellaVia.Math.PointD(-XWertRand, -YWertRand)
                pntBR = New SellaVia.Math.PointD(-XWertRand, 0)
            Else
                pntAL = New SellaVia.Math.PointD(-XWertHV1PA, YWertHV1PA)
                pntAR = New SellaVia.Math.PointD(-XWertHV1PA + 5, YWertHV1PA + 5)

                pntLL = New SellaVia.Math.PointD(XWertRand, -YWertRand)
                pntLR = New SellaVia.Math.PointD(0, -YWertRand)

                pntBL = New SellaVia.Math.PointD(XWertRand, -YWertRand)
                pntBR = New SellaVia.Math.PointD(XWertRand, 0)
            End If

        End If

        ' pntSV lies on the horizontal edge line and pntS1 on the vertical one; pntS2 at the
        ' origin closes the three-point section passed on below.
        pntSV = SellaVia.Math.Geo.CutLines(pntAL, pntAR, pntLL, pntLR)
        pntS1 = SellaVia.Math.Geo.CutLines(pntAL, pntAR, pntBL, pntBR)
        pntS2 = New SellaVia.Math.PointD(0, 0)

        ' The length 50 is only a radius for the two direction points; pnt1, the origin pntM and
        ' pnt2 define the wedge from Alpha1 to Alpha2.
        Dim XWertHV1PA1 As Double = 50 * CosGrad(Schnittwinkel.Alpha1)
        Dim YWertHV1PA1 As Double = 50 * SinGrad(Schnittwinkel.Alpha1)

        Dim XWertHV1PA2 As Double = 50 * CosGrad(Schnittwinkel.Alpha2)
        Dim YWertHV1PA2 As Double = 50 * SinGrad(Schnittwinkel.Alpha2)

        Dim pnt1 As SellaVia.Math.PointD = New SellaVia.Math.PointD(XWertHV1PA1, YWertHV1PA1)
        Dim pntM As SellaVia.Math.PointD = New SellaVia.Math.PointD(0, 0)
        Dim pnt2 As SellaVia.Math.PointD = New SellaVia.Math.PointD(XWertHV1PA2, YWertHV1PA2)

        Return getCutSectionLength(pntSV, pntS1, pntS2, pnt1, pntM, pnt2)

    End Function

#End Region

#Region " Verdrehung des Sektors für SIA "

    ''' <summary>
    ''' Writes Öff.dui for the SWE variant. The affin flag selects between two case tables, and both
    ''' take mFall as set by SetValue_BS8110SOLRITO.
    ''' </summary>
    Private Sub Get_delta_ui_SWE(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing
        Dim ux(2) As Double

        ' Only Kennung 1 (raw) and 2 (effective) assign an angle pair; any other value leaves
        ' Schnittwinkel as Nothing, and every case below reads it.
        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select
        SetValue_BS8110SOLRITO(St, PL, ls, affin) 'Muss vor dem CASE stehen.
        ' In the affin table, all rectangular-type cases including fall4, fall8 and fall9 go
        ' through the sector routine, so no corner geometry is used.
        If affin Then
            Select Case mFall
                Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                    Get_Sektor_ui(Öff, Schnittwinkel, ls)
                    ' For blade columns, the Get_deltaSektor correction is subtracted from the
                    ' sector result already held in Öff.dui.
                    If St.IsBladeColumn Then
                        Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                    End If


                Case "fall5" 'Kreisstütze
                    ' The circular case adds the two parts returned for index 1 and index 2 and
                    ' overwrites Öff.dui with the sum.
                    ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(0) = ux(1) + ux(2)
                    Öff.dui = ux(0)

                Case "fall6", "fall7" 'Stützen aus dem Lexikon (Keine Bestimmung der Schnittwinkel)
                    ' Here the sector radius is ls plus half the column dimension d, unlike the
                    ' rectangular cases, which pass ls alone.
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + St.d / 2)


            End Select
        Else
            ' Cases missing from this table, such as fall9 here, leave Öff.dui unchanged.
            Select Case mFall
                Case "fall1", "fall2", "fall3" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                    Get_Sektor_ui(Öff, Schnittwinkel, ls)
                    If St.IsBladeColumn Then
                        Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                    End If

                Case "fall5", "fall6" 'Kreisstütze
                    ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(0) = ux(1) + ux(2)
                    Öff.dui = ux(0)

                Case "fall4" 'Stützen auf der Kante mit Lexikonwert
                    ' The corner point sits ls/√2 beyond the column half-sizes in each direction.
                    ' For example, d = 40 and ls = 20 give zx1 = 20 + 14.14 = 34.14. The edge
                    ' distances are the half-sizes plus rx and ry.
                    Dim zx1 As Double = (St.d / 2) + System.Math.Sqrt(ls ^ 2 / 2)
                    Dim zy1 As Double = (St.b / 2) + System.Math.Sqrt(ls ^ 2 / 2)
                    Dim zx2 As Double = (St.d / 2) + St.rx
                    Dim zy2 As Double = (St.b / 2) + St.ry

                    Öff.dui = getCornerCutSectionLength(zx1, zy1, zx2, zy2, Schnittwinkel)

                Case "fall7" 'Stützen auf der Kante ohne Lexikonwert
                    ' The offset is measured diagonally from the column centre: d = 40 and ls = 20
                    ' give zx1 = zy1 = 40/√2 ≈ 28.28. Both edge distances here use d, not b.
                    Dim zx1 As Double = System.Math.Sqrt((St.d / 2 + ls) ^ 2 / 2)
                    Dim zy1 As Double = zx1
                    Dim zx2 As Double = (St.d / 2) + St.rx
                    Dim zy2 As Double = (St.d / 2) + St.ry

                    Öff.dui = getCornerCutSectionLength(zx1, zy1, zx2, zy2, Schnittwinkel)

                Case "fall8" 'Stützen auf der Kante
                    Dim zx1 As Double = (St.d / 2) + System.Math.Sqrt(ls ^ 2 / 2)
                    Dim zy1 As Double = (St.d / 2) + System.Math.Sqrt(ls ^ 2 / 2)
                    ' The edge distance is d − b in both directions, while the inner point uses
                    ' d/2 for x and y.
                    Dim zx2 As Double = St.d - St.b
                    Dim zy2 As Double = St.d - St.b

                    Öff.dui = getCornerCutSectionLength(zx1, zy1, zx2, zy2, Schnittwinkel)


            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the SWE routine, except that the affin branch exits early. In the non-affin
    ''' table, fall4 joins the sector cases and fall6 and fall7 use the circular sum.
    ''' </summary>
    Private Sub Get_delta_ui_BS8110HDB(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing
        Dim ux(2) As Double

        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select
        SetValue_BS8110SOLRITO(St, PL, ls, affin)
        If affin Then
            Select Case mFall
                Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                    Get_Sektor_ui(Öff, Schnittwinkel, ls)
                    If St.IsBladeColumn Then
                        Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                    End If

                Case "fall5" 'Kreisstütze
                    ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                    ux(0) = ux(1) + ux(2)
                    Öff.dui = ux(0)

                Case "fall6", "fall7" 'Stützen aus dem Lexikon (Keine Bestimmung der Schnittwinkel)
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + St.d / 2)
            End Select
            ' Without this exit, the non-affin table below would run again and overwrite Öff.dui.
            Exit Sub
        End If

        ' Cases fall8 and beyond are not handled in the non-affin path, so Öff.dui keeps its
        ' previous value for them.
        Select Case mFall
            Case "fall1", "fall2", "fall3", "fall4" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                Get_Sektor_ui(Öff, Schnittwinkel, ls)
                If St.IsBladeColumn Then
                    Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                End If

            Case "fall5", "fall6", "fall7" 'Kreisstütze
                ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(0) = ux(1) + ux(2)
                Öff.dui = ux(0)

        End Select

    End Sub


    ''' <summary>
    ''' Writes Öff.dui for the SIA-type norms, using the a0 and b0 values of the norm object chosen
    ''' from PL.norm.
    ''' </summary>
    Private Sub Get_delta_ui_SIA(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double)
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing
        Dim ux(2) As Double
        Dim SIA As ISIAClass = Nothing

        ' Only SIA_ZUL, ACI318 and ACI318_93 assign an object; fall6, fall7, fall10 and fall11
        ' read a0/b0 from it, so those cases need one of these norms.
        Select Case PL.norm
            Case EnumDictionary.eNorm.SIA_ZUL
                SIA = Me.SIA
            Case EnumDictionary.eNorm.ACI318, EnumDictionary.eNorm.ACI318_93
                SIA = Me.SIA262
        End Select


        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select


        ' False selects the inner values for SetValue_SIA; Get_delta_ua_SIA passes True for the
        ' outer ones.
        SetValue_SIA(St, PL, ls, False)

        Select Case mFall

            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                Get_Sektor_ui(Öff, Schnittwinkel, ls)
                If St.IsBladeColumn Then
                    Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                End If

            Case "fall5" 'Kreisstütze
                ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(0) = ux(1) + ux(2)
                Öff.dui = ux(0)

            Case "fall6" 'Stützen auf der Kante
                ' A positive b0 uses a sector enlarged by d/2; otherwise only the first circular
                ' part is taken, not the two-part sum used by fall5.
                If SIA.b0 > 0 Then
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.d / 2))
                Else
                    Öff.dui = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                End If

            Case "fall7" 'Stützen auf der Kante
                ' Only when both a0 and b0 are below 0.001 does the circular part replace the
                ' enlarged sector.
                If SIA.a0 < 0.001 And SIA.b0 < 0.001 Then
                    Öff.dui = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                Else
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.d / 2))
                End If

            Case "fall10" 'Stützen des Typ Bladestütze
                ' The larger of a0 and b0 decides the enlargement: a0 uses b/2 and b0 uses d/2. If
                ' the larger value is not above 0.0001, the circular sector with b/2 is used. The
                ' blade correction still uses the unenlarged ls.
                If SIA.a0 >= SIA.b0 Then
                    If SIA.a0 > 0.0001 Then
                        Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                        If St.IsBladeColumn Then
                            Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                        End If
                    Else
                        Get_CircleSektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    End If
                Else
                    If (SIA.b0 > 0.0001) Then
                        Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.d / 2))
                        If St.IsBladeColumn Then
                            Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, ls)
                        End If
                    Else
                        Get_CircleSektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    End If
                End If

            ' fall11 always enlarges by b/2 and switches to the circular sector only when a0 is
            ' not positive.
            Case "fall11" 'Stützen des Typ Bladestütze
                If SIA.a0 > 0.0 Then
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                Else
                    Get_CircleSektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                End If

        End Select
    End Sub


    ''' <summary>
    ''' Computes Öff.dua with the same case logic as Get_delta_ui_SIA, but uses outer values such as
    ''' bA0 and aA0 in some branches. Öff.dui is kept unchanged across the call.
    ''' </summary>
    Private Sub Get_delta_ua_SIA(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double)
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing
        Dim ux(2) As Double
        Dim dui As Double
        Dim SIA As ISIAClass = Nothing

        Select Case PL.norm
            Case EnumDictionary.eNorm.SIA_ZUL
                SIA = Me.SIA
            Case EnumDictionary.eNorm.ACI318, EnumDictionary.eNorm.ACI318_93
                SIA = Me.SIA262
        End Select


        ' Get_Sektor_ui and Get_CircleSektor_ui leave their result in Öff.dui, so the caller's
        ' value is saved here and written back at the end.
        dui = Öff.dui
        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select


        ' True selects the outer values, matching the bA0/aA0 tests below.
        SetValue_SIA(St, PL, ls, True)

        Select Case mFall

            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                Get_Sektor_ui(Öff, Schnittwinkel, ls)
                Öff.dua = Öff.dui
                If St.IsBladeColumn Then
                    Öff.dua = Öff.dua - Get_deltaSektor(Öff, Schnittwinkel, ls)
                End If

            Case "fall5" 'Kreisstütze
                ux(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                ux(0) = ux(1) + ux(2)
                Öff.dua = ux(0)

            Case "fall6" 'Stützen auf der Kante
                ' fall6 tests bA0, but fall7 below still tests the inner a0 and b0.
                If SIA.bA0 > 0 Then
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.d / 2))
                    Öff.dua = Öff.dui

                Else
                    Öff.dua = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                End If

            Case "fall7" 'Stützen auf der Kante
                If SIA.a0 < 0.001 And SIA.b0 < 0.001 Then
                    Öff.dua = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, ls)
                Else
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.d / 2))
                    Öff.dua = Öff.dui
                End If

            Case "fall10" 'Stützen des Typ Bladestütze
                ' fall10 here tests only aA0 and always enlarges by b/2, unlike the a0/b0
                ' comparison in the inner routine.
                If SIA.aA0 > 0 Then
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    Öff.dua = Öff.dui
                    If St.IsBladeColumn Then
                        Öff.dua = Öff.dua - Get_deltaSektor(Öff, Schnittwinkel, ls)
                    End If
                Else
                    Get_CircleSektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    Öff.dua = Öff.dui
                End If

            Case "fall11" 'Stützen des Typ Bladestütze
                If SIA.aA0 > 0 Then
                    Get_Sektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    Öff.dua = Öff.dui
                Else
                    Get_CircleSektor_ui(Öff, Schnittwinkel, ls + (St.b / 2))
                    Öff.dua = Öff.dui
                End If
        End Select

        Öff.dui = dui
    End Sub
#End Region


    ''' <summary>
    ''' Keeps one level of history: a second call before Restore_Fall overwrites mFall_Old. The
    ''' class-level ST and mFall are both set, so either can be read afterwards.
    ''' </summary>
    Public Sub Save_Fall(New_Fall As String)
        mFall_Old = ST.Fall
        ST.Fall = New_Fall
        mFall = New_Fall
    End Sub  'Sichert den aktuellen Stützenfall und setzt den neuen

    ''' <summary>
    ''' Sets both ST.Fall and mFall back to the saved case; it has effect only after Save_Fall has
    ''' stored one.
    ''' </summary>
    Public Sub Restore_Fall()
        ST.Fall = mFall_Old
        mFall = mFall_Old
    End Sub  'Stellt den alten Stützenfall wieder her.

#Region "u0 für EC 2"
    ''' <summary>
    ''' Computes the EC2 u0 reduction into Öff.dui with ls fixed at zero, so the section is taken at
    ''' the column face itself.
    ''' </summary>
    Private Sub Get_delta_u0_EC2(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim dx(2) As Double
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel = Nothing
        Dim i As Integer

        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select


        ' Dispatches on St.Fall directly instead of mFall, so the case must already be on the
        ' column object.
        Select Case St.Fall
            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'Stütze Rechteck, Stütze Kreis und rechteckige Stütze abgeschrägt(Hochkantstütze)
                ' The set-up runs before the sector call, because each rectangular case calls
                ' SetValue_u0_EC2 first.
                SetValue_u0_EC2(St, PL, 0.0#, affin)
                Get_Sektor_ui(Öff, Schnittwinkel, 0.0#)
                If St.IsBladeColumn Then
                    Öff.dui = Öff.dui - Get_deltaSektor(Öff, Schnittwinkel, 0.0#)
                End If
                Exit Sub

            Case "fall5" 'Kreisstütze
                ' fall5 sets up a single sector directly instead of calling a SetValue routine.
                ' Sector 1 starts at 0 and spans 360, so mAlfa_E(1) = 0 + 360 = 360.
                mBeta(1) = 0.0#
                mBeta(2) = 360.0#
                mBeta(3) = 0.0#
                mAlfa(1) = mBeta(2)
                mAlfa_A(1) = mBeta(3)
                mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

                ' Sectors 2 to 12 are switched off so that only the full-circle sector 1
                ' contributes.
                For i = 2 To 12
                    mSektor(i) = False
                Next i

                dx(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, 0.0#)

                dx(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, 0.0#)

                dx(0) = dx(1) + dx(2)

                Öff.dui = dx(0)

                Exit Sub

            Case "fall6", "fall7" 'Stützen aus dem Lexikon (Keine Bestimmung der Schnittwinkel)
                ' Lexicon cases reuse the BS8110 set-up with ls = 0, so the sector radius is just
                ' d/2.
                SetValue_BS8110SOLRITO(St, PL, 0.0#, affin)
                Get_Sektor_ui(Öff, Schnittwinkel, St.d / 2)

        End Select


    End Sub
#End Region

End Class
