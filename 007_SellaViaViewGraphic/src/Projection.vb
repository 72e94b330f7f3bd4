' Maps world points onto a 2D view plane using either a central (perspective) or a parallel
' projection. prstc_pt sets a view from an eye point and a reference point, and prstp_pt sets one
' from a direction and a reference point. Each saves the old state, fills the view normal and an
' up vector, and calls pmkpi_pt, which builds a 3x3 frame of screen x, screen y and viewing
' direction and has prinv_pt invert it in place. prw2u_pt then multiplies world offsets by that
' inverse. If a new view cannot be built, the previous one is restored and rebuilt.
Imports System.Math
Public Class Projection
    Const GI_PI As Double = 3.1415926535897900
    ''' <summary>
    ''' Tolerance of 1e-10, used for vector lengths, for the vertical-view test and, scaled, for the
    ''' determinant test.
    ''' </summary>
    Const INV_EPS_GI As Double = 0.0000000001

    Private m_eyept() As Double = {2000.0, -5000.0, 2000.0}
    Private m_rptr0() As Double = {0, 0, 0}
    Private m_normn() As Double = {-2000.0, 5000.0, -2000.0}
    Private m_upvec() As Double = {0.0, 0.0, 1.0}
    Private m_dparp() As Double = {-2000.0, 5000.0, -2000.0}
    ''' <summary>
    ''' A 3x3 matrix stored row-major (index = row*3 + column). pmkpi_pt writes the frame into its
    ''' columns, and after prinv_pt it holds the inverse that prw2u_pt applies.
    ''' </summary>
    Private m_pmtinv(8) As Double
    Private m_vpyang As Double = GI_PI / 4.0#

    Private m_prjtyp As eProjektion = eProjektion.Parallel

    Public Enum eProjektion
        Zentral
        Parallel
    End Enum

    Public ReadOnly Property Typ() As eProjektion
        Get
            Typ = m_prjtyp
        End Get
    End Property

    Public ReadOnly Property eyepoint_X() As Double
        Get
            eyepoint_X = m_eyept(0)
        End Get
    End Property

    Public ReadOnly Property eyepoint_Y() As Double
        Get
            eyepoint_Y = m_eyept(1)
        End Get
    End Property

    Public ReadOnly Property eyepoint_Z() As Double
        Get
            eyepoint_Z = m_eyept(2)
        End Get
    End Property

    Public ReadOnly Property refpoint_X() As Double
        Get
            refpoint_X = m_rptr0(0)
        End Get
    End Property

    Public ReadOnly Property refpoint_Y() As Double
        Get
            refpoint_Y = m_rptr0(1)
        End Get
    End Property

    Public ReadOnly Property refpoint_Z() As Double
        Get
            refpoint_Z = m_rptr0(2)
        End Get
    End Property

    Public Sub New()
        ' Builds the default parallel view, looking along (-2000,5000,-2000) from
        ' (2000,-5000,2000) toward the origin with Z up.
        pmkpi_pt()
    End Sub
    '
    ' II  Projektionsrichtung, Augpunkt bzw. Betrachtungsrichtung,
    '      Referenzpunkt, Up-vector und Cutting-Plane festlegen
    '
    Private Function pmkpi_pt() As Boolean
        Dim xlg As Double, t_prod As Double

        ' Normalizes the view normal. A length under the tolerance, such as an eye equal to the
        ' reference point, fails before m_pmtinv is touched.
        xlg = Sqrt(m_normn(0) * m_normn(0) + m_normn(1) * m_normn(1) + m_normn(2) * m_normn(2))
        If xlg < INV_EPS_GI Then
            pmkpi_pt = False
            Exit Function
        End If
        m_normn(0) = m_normn(0) / xlg
        m_normn(1) = m_normn(1) / xlg
        m_normn(2) = m_normn(2) / xlg

        ' Screen y is the up vector minus its component along the normal, stored in column 1
        ' (indices 1, 4, 7); e.g. normal (0,1,0) and up (0,0,1) give t_prod 0 and y = (0,0,1). An
        ' up vector parallel to the normal leaves y near zero, and the build fails.
        t_prod = m_normn(0) * m_upvec(0) + m_normn(1) * m_upvec(1) + m_normn(2) * m_upvec(2)
        '
        ' Berechnen der y-Richtung
        '
        m_pmtinv(1) = m_upvec(0) - t_prod * m_normn(0)
        m_pmtinv(4) = m_upvec(1) - t_prod * m_normn(1)
        m_pmtinv(7) = m_upvec(2) - t_prod * m_normn(2)
        xlg = Sqrt(m_pmtinv(1) * m_pmtinv(1) + m_pmtinv(4) * m_pmtinv(4) + m_pmtinv(7) * m_pmtinv(7))
        If xlg < INV_EPS_GI Then
            pmkpi_pt = False
            Exit Function
        End If
        m_pmtinv(1) = m_pmtinv(1) / xlg
        m_pmtinv(4) = m_pmtinv(4) / xlg
        m_pmtinv(7) = m_pmtinv(7) / xlg
        '
        ' Berechnung der x Richtung
        '
        m_pmtinv(0) = m_normn(1) * m_pmtinv(7) - m_normn(2) * m_pmtinv(4)
        ' Column 0 (indices 0, 3, 6) is normal × y, so x, y and the normal form an orthonormal
        ' set; normal (0,1,0) with y (0,0,1) gives x = (1,0,0).
        m_pmtinv(3) = -m_normn(0) * m_pmtinv(7) + m_normn(2) * m_pmtinv(1)
        m_pmtinv(6) = m_normn(0) * m_pmtinv(4) - m_normn(1) * m_pmtinv(1)

        ' Column 2 is the unnormalized viewing direction. For central projection it is eye to
        ' reference, so after inversion the reference point gets depth coefficient 1. For parallel
        ' projection it is minus m_dparp.
        If m_prjtyp = eProjektion.Zentral Then
            m_pmtinv(2) = m_rptr0(0) - m_eyept(0)
            m_pmtinv(5) = m_rptr0(1) - m_eyept(1)
            m_pmtinv(8) = m_rptr0(2) - m_eyept(2)
        Else
            m_pmtinv(2) = -m_dparp(0)
            m_pmtinv(5) = -m_dparp(1)
            m_pmtinv(8) = -m_dparp(2)
        End If

        pmkpi_pt = prinv_pt()
    End Function
    '
    ' III  Projektionsmatrix bzw. ihre Inverse berechnen.
    '
    Private Function prinv_pt() As Boolean
        ' pvbnp receives the adjugate (transposed cofactors) and d2 the determinant expanded along
        ' row 0, so pvbnp/d2 is the inverse.
        Dim pvbnp(9) As Double, d1 As Double, d2 As Double
        Dim i As Short

        prinv_pt = True
        pvbnp(0) = m_pmtinv(4) * m_pmtinv(8) - m_pmtinv(7) * m_pmtinv(5)
        pvbnp(1) = m_pmtinv(7) * m_pmtinv(2) - m_pmtinv(1) * m_pmtinv(8)
        pvbnp(2) = m_pmtinv(1) * m_pmtinv(5) - m_pmtinv(4) * m_pmtinv(2)
        pvbnp(3) = m_pmtinv(6) * m_pmtinv(5) - m_pmtinv(3) * m_pmtinv(8)
        pvbnp(4) = m_pmtinv(0) * m_pmtinv(8) - m_pmtinv(6) * m_pmtinv(2)
        pvbnp(5) = m_pmtinv(3) * m_pmtinv(2) - m_pmtinv(0) * m_pmtinv(5)
        pvbnp(6) = m_pmtinv(3) * m_pmtinv(7) - m_pmtinv(6) * m_pmtinv(4)
        pvbnp(7) = m_pmtinv(6) * m_pmtinv(1) - m_pmtinv(0) * m_pmtinv(7)
        pvbnp(8) = m_pmtinv(0) * m_pmtinv(4) - m_pmtinv(3) * m_pmtinv(1)
        d2 = m_pmtinv(0) * pvbnp(0) + m_pmtinv(1) * pvbnp(3) + m_pmtinv(2) * pvbnp(6)
        d1 = 0.0
        For i = 0 To 8
            d1 = d1 + System.Math.Abs(m_pmtinv(i))
        Next i
        ' The matrix counts as singular when |det| is below 1e-10/9 of the sum of absolute
        ' entries. m_pmtinv is then left as it was and False makes the callers restore the
        ' previous view.
        If System.Math.Abs(d2) < d1 * INV_EPS_GI / 9.0 Then
            prinv_pt = False
        Else
            For i = 0 To 8
                m_pmtinv(i) = pvbnp(i) / d2
            Next i
        End If

    End Function
    ''' <summary>
    ''' Writes view-plane coordinates to xu_p and yu_p; the world coordinates passed in are not
    ''' changed.
    ''' </summary>
    Public Sub prw2u_pt(ByRef xw As Double, ByRef yw As Double, ByRef zw As Double, ByRef xu_p As Double, ByRef yu_p As Double)
        '
        '  Projektion eines Weltkoordinatenpunkts (xw, yw, zw)
        '  auf VPL(xu_p, yu_p)
        '
        Dim a As Double, b As Double, c As Double
        Dim fact As Double

        ' The offset is taken from the eye, and fact is its depth coefficient, which is 1 on the
        ' plane through the reference point. A point twice as deep gets fact 2 and half the screen
        ' offset. A fact below 0.001 (at or behind the eye) returns early, and the outputs keep
        ' their previous values.
        If m_prjtyp = eProjektion.Zentral Then
            a = xw - m_eyept(0)
            b = yw - m_eyept(1)
            c = zw - m_eyept(2)
            fact = m_pmtinv(6) * a + m_pmtinv(7) * b + m_pmtinv(8) * c
            If fact < 0.001 Then Return
        Else
            ' Parallel: the offset is taken from the reference point and fact stays 1, so depth
            ' has no effect on the result.
            a = xw - m_rptr0(0)
            b = yw - m_rptr0(1)
            c = zw - m_rptr0(2)
            fact = 1.0
        End If
        '
        '  Projektion auf VPL
        '
        xu_p = (m_pmtinv(0) * a + m_pmtinv(1) * b + m_pmtinv(2) * c) / fact
        yu_p = (m_pmtinv(3) * a + m_pmtinv(4) * b + m_pmtinv(5) * c) / fact
    End Sub

    ' o  Definition der Projektionsrichtung, des Augpunkts bzw.
    '     der Betrachtungsrichtung, des Referenzpunkts.
    '     Up-Vektor ist nach oben orientiert.
    '  Parameter:
    '   xyw_e/xyw_d : Weltkoordinaten des Augpunkts/ der
    '                  Betrachtungsrichtung (im positiven Trihedral)
    '   xyw_r       : Weltkoordinaten des Referenzpunkts.

    Public Sub prstc_pt(ByRef xwe As Double, ByRef ywe As Double, ByRef zwe As Double, ByRef xwr As Double, ByRef ywr As Double, ByRef zwr As Double)
        Dim i As Short, juutyp As Short
        Dim eyptz(2), rptr0z(2), normnz(2), upvecz(2) As Double

        ' Eye, reference, normal, up vector and projection type are saved so that a failed build
        ' below can be undone.
        For i = 0 To 2
            eyptz(i) = m_eyept(i)
            rptr0z(i) = m_rptr0(i)
            normnz(i) = m_normn(i)
            upvecz(i) = m_upvec(i)
        Next i
        juutyp = CType(m_prjtyp, Short)
        m_eyept(0) = xwe
        m_eyept(1) = ywe
        m_eyept(2) = zwe
        m_rptr0(0) = xwr
        m_rptr0(1) = ywr
        m_rptr0(2) = zwr
        ' The normal runs from eye to reference; pmkpi_pt normalizes it.
        m_normn(0) = xwr - m_eyept(0)
        m_normn(1) = ywr - m_eyept(1)
        m_normn(2) = zwr - m_eyept(2)
        ' Z is up. When the eye lies directly above or below the reference, the view runs along Z, so up
        ' becomes +Y when looking down and -Y when looking up.
        m_upvec(0) = 0.0
        m_upvec(1) = 0.0
        m_upvec(2) = 1.0
        '
        ' Sonderfaelle
        '
        If Abs(xwr - xwe) < INV_EPS_GI And Abs(ywr - ywe) < INV_EPS_GI Then
            If zwe >= zwr Then
                m_upvec(1) = +1.0
            Else
                m_upvec(1) = -1.0
            End If
            m_upvec(2) = 0.0
        End If
        m_prjtyp = eProjektion.Zentral
        ' Building fails for an eye equal to the reference or a singular matrix. The saved state
        ' is then put back and its frame rebuilt.
        If pmkpi_pt() = False Then
            For i = 0 To 2
                m_eyept(i) = eyptz(i)
                m_rptr0(i) = rptr0z(i)
                m_normn(i) = normnz(i)
                m_upvec(i) = upvecz(i)
            Next i
            m_prjtyp = CType(juutyp, eProjektion)
            pmkpi_pt()
        End If

    End Sub
    '
    '  Parallelprojektion, siehe prstc_pt
    '
    Public Sub prstp_pt(ByRef xwd As Double, ByRef ywd As Double, ByRef zwd As Double, ByRef xwr As Double, ByRef ywr As Double, ByRef zwr As Double)
        Dim i As Short, juutyp As Short
        Dim versz(2), rptr0z(2), normnz(2), upvecz(2) As Double

        For i = 0 To 2
            versz(i) = m_dparp(i)
            rptr0z(i) = m_rptr0(i)
            normnz(i) = m_normn(i)
            upvecz(i) = m_upvec(i)
        Next i
        juutyp = CType(m_prjtyp, Short)
        m_dparp(0) = xwd
        m_dparp(1) = ywd
        m_dparp(2) = zwd
        m_rptr0(0) = xwr
        m_rptr0(1) = ywr
        m_rptr0(2) = zwr
        ' The direction serves as the normal, and m_dparp keeps the same vector for column 2.
        m_normn(0) = xwd
        m_normn(1) = ywd
        m_normn(2) = zwd
        m_upvec(0) = 0.0
        m_upvec(1) = 0.0
        m_upvec(2) = 1.0
        '
        ' Sonderfaelle
        '
        If Abs(xwd) < INV_EPS_GI And Abs(ywd) < INV_EPS_GI Then
            If zwd < 0.0 Then
                m_upvec(1) = +1.0
            Else
                m_upvec(1) = -1.0
            End If
            m_upvec(2) = 0.0
        End If
        m_prjtyp = eProjektion.Parallel
        If pmkpi_pt() = False Then
            For i = 0 To 2
                m_dparp(i) = versz(i)
                m_rptr0(i) = rptr0z(i)
                m_normn(i) = normnz(i)
                m_upvec(i) = upvecz(i)
            Next i
            m_prjtyp = CType(juutyp, eProjektion)
            pmkpi_pt()
        End If

    End Sub

End Class
