''' <summary>
''' Computes the factor Beta from the moments MEdx and MEdy and the shear force ST.Vd, reading
''' geometry from the clsSOLRITO_Stütze and clsSOLRITO_Platte services. Those services are fetched
''' lazily through the CalculationKernelServices instance given to the constructor. Calculation runs
''' on construction, on Refresh and whenever a moment is set. It picks one of nine cases by the
''' string ST.Fall, builds the length _u1, its weighted mean offsets Xs/Ys, the values W1x/W1y and
''' the factors kx/ky from Getk, and then combines them into Beta. Every result is exposed only
''' through read-only properties.
''' </summary>
Public Class PlasticLoadIncrease
    Private _MEdx As Double = 0
    ''' <summary>
    ''' in kNm
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.ReadOnly(True)>
    Public Property MEdx As Double
        Get
            Return _MEdx
        End Get
        Set(value As Double)
            ' Each assignment recomputes every result at once. Setting both moments therefore runs
            ' Calculation twice, and the first run still uses the previous value of the other
            ' moment.
            _MEdx = value
            Calculation()
        End Set
    End Property
    Private _MEdy As Double = 0
    ''' <summary>
    ''' in kNm
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.ReadOnly(True)>
    Public Property MEdy As Double
        Get
            Return _MEdy
        End Get
        Set(value As Double)
            _MEdy = value
            Calculation()
        End Set
    End Property

    Private _beta As Double = 0
    Public ReadOnly Property Beta As Double
        Get
            Return _beta
        End Get
    End Property

    Private _VEd As Double = 0
    Public ReadOnly Property VEd As Double
        Get
            Return _VEd
        End Get
    End Property

    Private _u1 As Double = 0
    Public ReadOnly Property u1 As Double
        Get
            Return _u1
        End Get
    End Property
    Private _W1x As Double = 0
    Public ReadOnly Property W1x As Double
        Get
            Return _W1x
        End Get
    End Property
    Private _W1y As Double = 0
    Public ReadOnly Property W1y As Double
        Get
            Return _W1y
        End Get
    End Property
    Private _kx As Double = 0
    Public ReadOnly Property kx As Double
        Get
            Return _kx
        End Get
    End Property
    Private _ky As Double = 0
    Public ReadOnly Property ky As Double
        Get
            Return _ky
        End Get
    End Property
    Private _xs As Double = 0
    Public ReadOnly Property Xs As Double
        Get
            Return _xs
        End Get
    End Property
    Private _ys As Double = 0
    Public ReadOnly Property Ys As Double
        Get
            Return _ys
        End Get
    End Property
    '''<summary>
    '''evtl. Stütze zuständig für Momentnachweis
    '''</summary>
    '''<remarks></remarks>
    Private _St As clsSOLRITO_Stütze = Nothing
    Protected ReadOnly Property ST As clsSOLRITO_Stütze
        Get
            ' The service is looked up once and cached, so a later change to the service registry
            ' is not seen here.
            If _St Is Nothing Then
                ' This needs m_calculationKernelService to be assigned already, which is why the
                ' constructor sets it before calling Refresh.
                _St = m_calculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            End If
            Return _St
        End Get
    End Property
    Private _PL As clsSOLRITO_Platte = Nothing
    Protected ReadOnly Property PL As clsSOLRITO_Platte
        Get
            If _PL Is Nothing Then
                _PL = m_calculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            End If
            Return _PL
        End Get
    End Property
    Private Sub Calculation()
        Dim b1X As Double = 0 ' Breite der Lastresultierenden
        Dim b1Y As Double = 0 'Breite der Lastresultierenden

        ' Every geometric input is scaled by 10 before use. dPla enters both as a straight length
        ' and through the Math.PI * dPla arc terms below.
        Dim dPla As Double = 2 * PL.hm * 10

        Dim c1 As Double
        Dim c2 As Double

        ' Offsets, W1 values and factors are zeroed on each run. Cases that never assign them,
        ' such as fall1 for Xs/Ys, then report 0 rather than a stale value.
        _xs = 0
        _ys = 0
        _W1x = 0
        _W1y = 0
        _kx = 0
        _ky = 0
        Select Case ST.Fall
            Case "fall1"
                c1 = ST.d * 10
                c2 = ST.b * 10
                ' Only fall1 fills b1X and b1Y; every other case leaves them at 0 and never reads
                ' them.
                b1X = ST.a1 * 10
                b1Y = ST.b1 * 10
            Case "fall2", "fall3", "fall4", "fall9"
                c1 = ST.d * 10
                c2 = ST.b * 10
            ' For fall5 to fall8 both dimensions come from ST.d, so c1 equals c2.
            Case "fall5", "fall6", "fall7"
                c1 = ST.d * 10
                c2 = ST.d * 10
            Case "fall8"
                c1 = ST.d * 10
                c2 = ST.d * 10
        End Select
        ' u0X and u0Y lengthen _u1 in fall2, fall3, fall4, fall6 and fall7, and are subtracted
        ' again in the offset sums.
        Dim u0X As Double = ST.rx * 10
        Dim u0Y As Double = ST.ry * 10

        _VEd = ST.Vd
        Select Case ST.Fall
            Case "fall1"
                _u1 = 2 * (b1X + b1Y) + 2 * dPla * Math.PI
            Case "fall2" 'C1-Innenecke eben
                _u1 = (2 * c2 + c1 + Math.PI * dPla + 2 * u0Y)
                ' _ys is a sum of segment lengths times their offsets, divided by _u1. For
                ' example, the 2 * c2 segment contributes c2 * c2 / 2 = c2 ^ 2.
                _ys = (c2 ^ 2 + c1 * (c2 + dPla) + Math.PI * dPla * (c2 + 2 * dPla / Math.PI) - u0Y ^ 2) / _u1
            Case "fall3" 'C2-Randstütze - Innenecke eben
                _u1 = (2 * c1 + c2 + Math.PI * dPla + 2 * u0X)
                _xs = (c1 ^ 2 + c2 * (c1 + dPla) + Math.PI * dPla * (c1 + 2 * dPla / Math.PI) - u0X ^ 2) / _u1
            Case "fall4" 'C3-Außenecke eben
                _u1 = (c1 + c2 + Math.PI / 2 * dPla + u0X + u0Y)
                _xs = (c1 ^ 2 / 2 + c2 * (c1 + dPla) + Math.PI / 2 * dPla * (c1 + 2 * dPla / Math.PI) - u0X ^ 2 / 2 + u0Y * (c1 + dPla)) / _u1
                _ys = ((c1 + u0X) * (c2 + dPla) + c2 ^ 2 / 2 + Math.PI / 2 * dPla * (c2 + 2 * dPla / Math.PI) - u0Y ^ 2 / 2) / _u1

            Case "fall5" 'D1 Innenwand
                _u1 = ((c1 + 2 * dPla) * Math.PI)
            Case "fall6" 'D2 Randwand
                _u1 = (Math.PI * (dPla + c2 / 2) + c2 + 2 * u0Y)
                _ys = (Math.PI * (dPla + c2 / 2) * (c2 / 2 + 2 * dPla / Math.PI) + c2 ^ 2 / 4 - u0Y ^ 2) / _u1
            Case "fall7" 'D3 Außenwand
                _u1 = (Math.PI / 2 * dPla + c2 + u0X + u0Y)
                _xs = (Math.PI / 2 * (c2 / 2 + dPla) * (c2 / 2 + 2 * dPla / Math.PI) + c2 ^ 2 / 8 + (u0Y + c2 / 2) * (c2 + dPla) - u0X ^ 2 / 2) / _u1
                _ys = (Math.PI / 2 * (c2 / 2 + dPla) * (c2 / 2 + 2 * dPla / Math.PI) + c2 ^ 2 / 8 + (u0X + c2 / 2) * (c2 + dPla) - u0Y ^ 2 / 2) / _u1

            Case "fall8"
                _u1 = (2 * c2 + Math.PI / 2 * dPla)
                _xs = (c2 ^ 2 / 2 + c2 * (c2 + dPla) + Math.PI / 2 * dPla * (c2 + 2 * dPla / Math.PI)) / _u1
                ' The fall8 formulas are symmetric in x and y, so the y offset simply copies the x
                ' offset.
                _ys = _xs
            Case "fall9"
                _u1 = (2 * c2 + c1 + Math.PI * dPla)
                _ys = (c2 ^ 2 + c1 * (c2 + dPla) + Math.PI * dPla * (c2 + 2 * dPla / Math.PI)) / _u1
        End Select
        ' This block must run after the one above, because most W1 formulas measure distances from
        ' _xs or _ys using Math.Abs.
        Select Case ST.Fall
            Case "fall1"
                _ky = (Getk(c1, c2))
                _kx = (Getk(c2, c1))
                ' fall1 has no offsets, so W1x and W1y are closed forms built from b1X, b1Y, c1,
                ' c2 and dPla.
                _W1y = (b1X * (c1 - b1X / 2) + 2 * b1Y * dPla + c1 * b1Y + Math.PI * dPla * c1 + 4 * dPla ^ 2)
                _W1x = (b1Y * (c2 - b1Y / 2) + 2 * b1X * dPla + b1X * c2 + Math.PI * dPla * c2 + 4 * dPla ^ 2)
            Case "fall2"
                _ky = (Getk(c1, c2))
                _kx = (Getk(c2, c1))
                _W1x = (2 * c2 * Math.Abs(c2 / 2 - _ys) + c1 * Math.Abs(c2 + dPla - _ys) + Math.PI * dPla * Math.Abs(c2 + 2 * dPla / Math.PI - _ys) + 2 * u0Y * Math.Abs(-u0Y / 2 - _ys))
                _W1y = (c1 ^ 2 / 4 + Math.PI * dPla * (c1 / 2 + 2 * dPla / Math.PI) + 2 * (c2 + u0Y) * (c1 / 2 + dPla))
            Case "fall3"
                _ky = (Getk(c1, c2))
                _kx = (Getk(c2, c1))
                _W1y = (2 * c1 * Math.Abs(c1 / 2 - _xs) + c2 * Math.Abs(c1 + dPla - _xs) + Math.PI * dPla * Math.Abs(c1 + 2 * dPla / Math.PI - _xs) + 2 * u0X * Math.Abs(-u0X / 2 - _xs))
                _W1x = (c2 ^ 2 / 4 + Math.PI * dPla * (c2 / 2 + 2 * dPla / Math.PI) + 2 * (c1 + u0X) * (c2 / 2 + dPla))
            Case "fall4"
                _ky = (Getk(c1, c2))
                _kx = (Getk(c2, c1))
                _W1x = (c2 * Math.Abs(c2 / 2 - _ys) + (c1 + u0X) * Math.Abs(c2 + dPla - _ys) + Math.PI * dPla / 2 * Math.Abs(c2 + 2 * dPla / Math.PI - _ys) + u0Y * Math.Abs(-u0Y / 2 - _ys))
                _W1y = (c1 * Math.Abs(c1 / 2 - _xs) + (c2 + u0Y) * Math.Abs(c1 + dPla - _xs) + Math.PI * dPla / 2 * Math.Abs(c1 + 2 * dPla / Math.PI - _xs) + u0X * Math.Abs(-u0X / 2 - _xs))

            Case "fall5" 'D1 Innenwand
                ' Getk with equal arguments always returns 0.6, because 0.6 + 0 * 0.3 = 0.6 is
                ' above the 0.45 floor. So kx = ky = 0.6 for fall5 to fall8.
                _ky = (Getk(c2, c2))
                _kx = _ky
                _W1x = (4 * (dPla + c2 / 2) ^ 2)
                _W1y = _W1x
            Case "fall6" 'D2 Randwand
                _ky = (Getk(c2, c2))
                _kx = _ky
                _W1x = (Math.PI * (dPla + c2 / 2) * Math.Abs(c2 / 2 + 2 * dPla / Math.PI - _ys) + c2 * Math.Abs(c2 / 4 - _ys) + 2 * u0Y * Math.Abs(-u0Y / 2 - _ys))
                _W1y = ((c2 + 2 * dPla) * (c2 + u0Y + dPla))

            Case "fall7" 'D3 Außenwand
                _ky = (Getk(c2, c2))
                _kx = _ky
                _W1x = (Math.PI / 2 * (c2 / 2 + dPla) * Math.Abs(c2 / 2 + 2 * dPla / Math.PI - _ys) + c2 / 2 * Math.Abs(c2 / 4 - _ys) + (u0X + c2 / 2) * Math.Abs(c2 + dPla - _ys) + u0Y * Math.Abs(-u0Y / 2 - _ys))
                _W1y = (Math.PI / 2 * (c2 / 2 + dPla) * Math.Abs(c2 / 2 + 2 * dPla / Math.PI - _xs) + c2 / 2 * Math.Abs(c2 / 4 - _xs) + (u0Y + c2 / 2) * Math.Abs(c2 + dPla - _xs) + u0X * Math.Abs(-u0X / 2 - _xs))

            Case "fall8"
                _ky = (Getk(c2, c2))
                _kx = _ky
                _W1x = (c2 * Math.Abs(c2 / 2 - _ys) + c2 * Math.Abs(c2 + dPla - _ys) + Math.PI * dPla / 2 * Math.Abs(c2 + 2 * dPla / Math.PI - _ys))
                _W1y = _W1x
            Case "fall9"
                _ky = (Getk(c1, c2))
                _kx = (Getk(c2, c1))
                _W1x = (2 * c2 * Math.Abs(c2 / 2 - _ys) + c1 * Math.Abs(c2 + dPla - _ys) + Math.PI * dPla * Math.Abs(c2 + 2 * dPla / Math.PI - _ys))
                _W1y = (c1 ^ 2 / 4 + Math.PI * dPla * (c1 / 2 + 2 * dPla / Math.PI) + 2 * (c2) * (c1 / 2 + dPla))
        End Select
        ' The x and y moment terms are combined as the square root of the sum of their squares,
        ' each scaled by _u1. Example: with the y term 0, kx * MEdx * 1000 / VEd / W1x = 0.0001
        ' and _u1 = 2000, Beta = 1 + 2000 * 0.0001 = 1.2.
        _beta = 1 + _u1 * Math.Sqrt((_kx * _MEdx * 1000 / _VEd / _W1x) ^ 2 + (_ky * _MEdy * 1000 / _VEd / _W1y) ^ 2)


        ' With both moments 0 the formula yields exactly 1, and this line raises it to 1.1.
        _beta = Math.Max(_beta, 1.1)
    End Sub
    Private Function Getk(c1 As Double, c2 As Double) As Double
        'Eingabe in cm
        '5. 39Expansionswert k für unterschiedliche Größe c1 von Innenstützen Tabelle 6.1 [1]
        If c1 > c2 Then
            ' If c1 is larger, k grows by 0.1 per unit of c1 / c2 above 1, capped at 0.8. For c1 =
            ' 40 and c2 = 20 the result is 0.6 + 1 * 0.1 = 0.7; for c1 = 60 and c2 = 20 it is 0.8.
            Getk = Math.Min(0.6 + (c1 / c2 - 1) * 0.1, 0.8)
        Else
            ' If c1 is not larger, k falls by 0.3 per unit of c1 / c2 below 1, with a floor of
            ' 0.45. For c1 = 20 and c2 = 40 the result is 0.6 - 0.5 * 0.3 = 0.45.
            Getk = Math.Max(0.6 + (c1 / c2 - 1) * 0.3, 0.45)
        End If
    End Function
    Private m_calculationKernelService As CalculationKernelServices
    Public Sub New(calculationKernelService As CalculationKernelServices)
        ' The service must be stored before Refresh, because Calculation reaches ST and PL, which
        ' resolve through it.
        m_calculationKernelService = calculationKernelService
        Refresh()
    End Sub
    Public Sub Refresh()
        ' Nothing watches the clsSOLRITO_Stütze or clsSOLRITO_Platte inputs, so callers must call
        ' Refresh after changing them to bring the results up to date.
        Calculation()
    End Sub
End Class
