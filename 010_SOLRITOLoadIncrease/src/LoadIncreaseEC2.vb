' Computes the EC2 load increase factor Beta from the column geometry, the unit case and the
' static load, and recomputes it whenever a relevant model property changes. ModelPropertyChanged
' binds the position, resolves the design-code calculation and calls Calculation. Calculation
' builds the perimeter length u1 and the centroid offsets xs/ys for the current unit case, then
' gets kx/ky from Getk and W1x/W1y through the protected setters, which raise change
' notifications. It then reduces the moments by the centroid offsets, combines everything into
' Beta with a lower bound of 1.1, and traces the intermediate values to the reporting service.
Imports System.ComponentModel
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Perimeter.Calculation
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.TestWriter.Contracts

''' <summary>
''' The load increase factor according to EC2
''' </summary>
<LoadIncreaseProvider("ALL", "EC2D, EC2FRA, EC2ITA, EC2A, EC2SWE", "Default, EC2")>
Public Class LoadIncreaseEC2
    Inherits LoadIncreaseBase
    Implements ILoadIncreaseEC2

    ''' <summary>
    ''' Working values of the last run: moments in kNm, VEd in kN, and u1, W1x/W1y, xs/ys in mm and
    ''' mm² (h is derived from lengths read in mm). They are overwritten by each Calculation, and
    ''' xs, ys, W1x, W1y, kx and ky are reset to zero at its start.
    ''' </summary>
    Private _MEdx As Double = 0.0
    Private _MEdy As Double = 0.0
    Private _VEd As Double = 0.0
    Private _kx As Double = 0.0
    Private _ky As Double = 0.0
    Private _u1 As Double = 0.0
    Private _W1x As Double = 0.0
    Private _W1y As Double = 0.0
    Private _beta As Double = 0.0
    Private _xs As Double = 0.0
    Private _ys As Double = 0.0

    ''' <summary>
    ''' Resolved again on model and design-code changes; while it is Nothing, Calculation returns
    ''' without doing anything.
    ''' </summary>
    Private _designCodeCalculation As DesignCodeMethodBase
    Private _Reporting As IReportingService = ReportingServiceFactory.GetReportingService()
    ''' <summary>
    ''' Re-entrancy guard: Calculation writes back into the static load, and the properties it
    ''' writes are among those that trigger recalculation.
    ''' </summary>
    Private _IsCalculating As Boolean = False

    Public Sub New(applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub

    ''' <summary>
    ''' The factor for the eccentrity around the x-axis
    ''' </summary>
    Public ReadOnly Property kx As Double Implements ILoadIncreaseEC2.kx
        Get
            Return _kx
        End Get
    End Property

    ''' <summary>
    ''' The factor for the eccentrity around the y-axis
    ''' </summary>
    Public ReadOnly Property ky As Double Implements ILoadIncreaseEC2.ky
        Get
            Return _ky
        End Get
    End Property

    ''' <summary>
    ''' The perimeter modulus W1 around the x-axis
    ''' </summary>
    Public ReadOnly Property W1x(unit As MeasurementUnit(Of Surface)) As Double Implements ILoadIncreaseEC2.W1x
        Get
            ' The value is held in mm² and converted only when it is read, so callers choose the
            ' unit.
            Return Surface.Convert(_W1x, Surface.mm2, unit)
        End Get
    End Property

    ''' <summary>
    ''' The perimeter modulus W1 around the y-axis
    ''' </summary>
    Public ReadOnly Property W1y(unit As MeasurementUnit(Of Surface)) As Double Implements ILoadIncreaseEC2.W1y
        Get
            Return Surface.Convert(_W1y, Surface.mm2, unit)
        End Get
    End Property

    ''' <summary>
    ''' The excentrity around the x-axis
    ''' </summary>
    Public ReadOnly Property xs(unit As MeasurementUnit(Of Linear)) As Double
        Get
            ' xs and ys are held in mm and remain 0 for unit cases that compute no centroid shift
            ' on that axis.
            Return Linear.Convert(_xs, Linear.mm, unit)
        End Get
    End Property

    ''' <summary>
    ''' The excentrity around the y-axis
    ''' </summary>
    Public ReadOnly Property ys(unit As MeasurementUnit(Of Linear)) As Double
        Get
            Return Linear.Convert(_ys, Linear.mm, unit)
        End Get
    End Property


    ''' <summary>
    ''' The four protected setters store a value and raise the matching notification only when it
    ''' differs from the current field by more than eps. Calculation zeroes the fields without
    ''' notifying, so the comparison is against zero and any nonzero result notifies on each run.
    ''' </summary>
    Protected WriteOnly Property CoefficientKx As Double
        Set(value As Double)
            If Math.Abs(_kx - value) > eps Then
                _kx = value
                OnPropertyChanged("kx")
            End If
        End Set
    End Property

    Protected WriteOnly Property CoefficientKy As Double
        Set(value As Double)
            If Math.Abs(_ky - value) > eps Then
                _ky = value
                OnPropertyChanged("ky")
            End If
        End Set
    End Property

    Protected WriteOnly Property SectionModulusX As Double
        Set(value As Double)
            If Math.Abs(_W1x - value) > eps Then
                _W1x = value
                OnPropertyChanged("W1x")
            End If
        End Set
    End Property

    Protected WriteOnly Property SectionModulusY As Double
        Set(value As Double)
            If Math.Abs(_W1y - value) > eps Then
                _W1y = value
                OnPropertyChanged("W1y")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Accepts the strategy directly when it is a DesignCodeMethodBase, or unwraps the
    ''' BaseCalculation of a multiple-calculation strategy. Any other strategy, or a missing
    ''' calculationService, yields Nothing.
    ''' </summary>
    Private Function GetDesignCodeCalculation() As DesignCodeMethodBase

        If calculationService IsNot Nothing Then

            If TypeOf calculationService.CalculationStrategy Is DesignCodeMethodBase Then
                Return DirectCast(calculationService.CalculationStrategy, DesignCodeMethodBase)

            ElseIf TypeOf calculationService.CalculationStrategy Is IDesignCodeMultipleCalculation Then
                Return DirectCast(DirectCast(calculationService.CalculationStrategy, IDesignCodeMultipleCalculation).BaseCalculation, DesignCodeMethodBase)
            End If

        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Calculation of the load increase factor according to EC2
    ''' </summary>
    Private Sub Calculation()

        ' Stops nested runs: if the StaticLoad writes below raise the notifications handled in
        ' ModelPropertyChanged, the inner call returns here.
        If _IsCalculating Then Return
        If _designCodeCalculation Is Nothing Then Return

        _IsCalculating = True

        _Reporting.WriteLine("")
        _Reporting.WriteLine("--- Loadincrease EC2 ---")

        ' first evaluate if it is a blade column
        Dim blade As Boolean = _designCodeCalculation.IsBladeColumn()


        Dim a As Double
        Dim b As Double
        Dim c As Double = 0.0
        Dim e As Double = 0.0
        Dim a1 As Double
        Dim b1 As Double

        ' h is twice the difference between slab dm and the column penetration depth, in mm; for
        ' example, dm 220 and depth 20 give h = 400.
        Dim h As Double = 2.0 * (position.Geometry.Slab.dm(Linear.mm) - position.Geometry.Column.PenetrationDepth(Linear.mm))

        ' Clears the results from the previous run so that unit cases which never set xs or ys
        ' leave them at 0.
        _xs = 0.0
        _ys = 0.0
        _W1x = 0.0
        _W1y = 0.0
        _kx = 0.0
        _ky = 0.0


        ' Cases 1, 10 and 2, 3, 4, 9 read a, b, a1 and b1. Cases 5 to 8 use a for both a and b and
        ' leave a1 and b1 at their local default of 0, so only those cases work from a single
        ' dimension.
        Select Case position.Common.UnitCase

            Case 1, 10

                a = _designCodeCalculation.a
                b = _designCodeCalculation.b
                a1 = _designCodeCalculation.a1
                b1 = _designCodeCalculation.b1


            Case 2, 3, 4, 9

                a = _designCodeCalculation.a
                b = _designCodeCalculation.b
                a1 = _designCodeCalculation.a1
                b1 = _designCodeCalculation.b1


            Case 5, 6, 7

                a = _designCodeCalculation.a
                b = _designCodeCalculation.a

            Case 8

                a = _designCodeCalculation.a
                b = _designCodeCalculation.a
        End Select


        ' The offsets c and e are read for every unit case, but only the formulas that use them
        ' depend on them.
        c = _designCodeCalculation.c
        e = _designCodeCalculation.e


        _VEd = position.Loads.StaticLoad.VEd(Pointload.kN)


        ' Keeps moments and eccentricities consistent in both input modes. With moments given, e =
        ' M / VEd, so Mx 50 kNm and VEd 500 kN give 0.1 m, and eccentricities become 0 when VEd is
        ' 0. With eccentricities given, M = VEd * e is written back.
        If position.Loads.StaticLoad.IsMoment Then

            _MEdx = position.Loads.StaticLoad.Mx(PointMoment.kNm)
            _MEdy = position.Loads.StaticLoad.M_Y(PointMoment.kNm)
            If _VEd <> 0 Then
                position.Loads.StaticLoad.eOutOfCenter(Linear.m) = _MEdx / _VEd
                position.Loads.StaticLoad.eOutOfCenterY(Linear.m) = _MEdy / _VEd
            Else
                position.Loads.StaticLoad.eOutOfCenter(Linear.m) = 0
                position.Loads.StaticLoad.eOutOfCenterY(Linear.m) = 0
            End If
        Else

            _MEdx = _VEd * position.Loads.StaticLoad.eOutOfCenter(Linear.m)
            _MEdy = _VEd * position.Loads.StaticLoad.eOutOfCenterY(Linear.m)
            position.Loads.StaticLoad.Mx(PointMoment.kNm) = _MEdx
            position.Loads.StaticLoad.M_Y(PointMoment.kNm) = _MEdy


        End If

        ' u1 is the perimeter length for the unit case; the case 2, 3, 4 and 6 to 9 branches also
        ' give the centroid offset from the column centre. Each offset is a first moment of the
        ' perimeter pieces divided by u1, minus half the column size.
        Select Case position.Common.UnitCase

            Case 1
                ' Straight sides plus a full circle of radius h; for example, a1 = b1 = 300 and h
                ' = 400 give 1200 + 2513 ≈ 3713 mm.
                _u1 = 2.0 * (a1 + b1) + 2 * h * Math.PI

            Case 2

                _u1 = 2.0 * b + a1 + Math.PI * h + 2 * e
                _ys = (b ^ 2 + a1 * (b + h) + Math.PI * h * (b + 2 * h / Math.PI) - e ^ 2) / _u1 - b / 2.0


            Case 3

                _u1 = 2.0 * a + b1 + Math.PI * h + 2.0 * c
                _xs = (a ^ 2 + b1 * (a + h) + Math.PI * h * (a + 2 * h / Math.PI) - c ^ 2) / _u1 - a / 2.0

            Case 4

                ' Two straight sides, a quarter circle, and the offsets c and e; both xs and ys
                ' shift here.
                _u1 = a + b + Math.PI / 2.0 * h + c + e

                _xs = (a ^ 2 / 2.0 + b * (a + h) + Math.PI / 2.0 * h * (a + 2.0 * h / Math.PI) - c ^ 2 / 2.0 + e * (a + h)) / _u1 - a / 2.0

                _ys = ((a + c) * (b + h) + b ^ 2 / 2.0 + Math.PI / 2.0 * h * (b + 2 * h / Math.PI) - e ^ 2 / 2.0) / _u1 - b / 2.0

            Case 5
                ' Full circle of diameter a + 2h; b equals a in this case.
                _u1 = (a + 2 * h) * Math.PI

            Case 6
                _u1 = Math.PI * (h + b / 2.0) + b + 2 * e
                _ys = (Math.PI * (h + b / 2.0) * (2.0 / Math.PI * (h + b / 2.0) + b / 2.0) + b ^ 2 / 4.0 - e ^ 2) / _u1 - b / 2.0


            Case 7
                _u1 = Math.PI / 2.0 * (h + b / 2.0) + b + c + e
                _xs = (Math.PI / 2.0 * (b / 2.0 + h) * (b / 2.0 + 2.0 / Math.PI * (h + b / 2.0)) + b ^ 2 / 8.0 +
                       (e + b / 2.0) * (b + h) - c ^ 2 / 2.0) / _u1 - b / 2.0
                _ys = (Math.PI / 2.0 * (b / 2.0 + h) * (b / 2.0 + 2.0 / Math.PI * (h + b / 2.0)) + b ^ 2 / 8.0 +
                       (c + b / 2.0) * (b + h) - e ^ 2 / 2.0) / _u1 - b / 2.0

            Case 8
                _u1 = 2.0 * b + Math.PI / 2.0 * h
                _xs = (b ^ 2 / 2 + b * (b + h) + Math.PI / 2.0 * h * (b + 2 * h / Math.PI)) / _u1 - b / 2.0
                _ys = _xs

            Case 9
                _u1 = 2.0 * b + a + Math.PI * h
                _ys = (b ^ 2 + a * (b + h) + Math.PI * h * (b + 2 * h / Math.PI)) / _u1 - b / 2.0


            ' The shorter side decides the arc radius and the length difference adds two straight
            ' runs; for example, a1 = 600, b1 = 300 and h = 400 give (300 + 800)π + 600 ≈ 4056 mm.
            Case 10
                If a >= b Then
                    _u1 = (b1 + 2 * h) * Math.PI + 2 * (a1 - b1)
                Else
                    _u1 = (a1 + 2 * h) * Math.PI + 2 * (b1 - a1)
                End If
        End Select


        ' kx uses Getk with the arguments swapped relative to ky, so a column with a > b gets ky ≥
        ' 0.6 and kx ≤ 0.6.
        Select Case position.Common.UnitCase
            Case 1
                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                ' Berechnung des Klammerterms aus dem Flächenterm
                SectionModulusY = a1 * (a - a1 / 2.0) + 2 * b1 * h + a * b1 + Math.PI * h * a + 4 * h ^ 2
                ' Closed-form modulus for the full perimeter; no centroid shift enters here.
                SectionModulusX = b1 * (b - b1 / 2.0) + 2 * a1 * h + a1 * b + Math.PI * h * b + 4 * h ^ 2
            Case 2
                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                ' A first estimate from the straight parts. When the centroid lies beyond the
                ' column face (ys > b/2), the arc is corrected using the half-angle alfa =
                ' asin((ys - b/2)/h), which needs that ratio to stay within 1 or Math.Asin returns
                ' NaN. The correction builds on _W1x, so the initial assignment must come first.
                SectionModulusX = 2 * (e + (b / 2.0) + _ys) ^ 2
                If _ys > b / 2.0 Then
                    Dim alfa As Double = Math.Asin((_ys - b / 2.0) / h)
                    Dim ys_b As Double = _ys - b / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + 2.0 * (2.0 * h * alfa * ys_b - (_ys - b / 2.0) ^ 2)
                End If
                SectionModulusY = a1 / 2.0 * (a - a1 / 2.0) + Math.PI * h * (a / 2.0 + 2.0 * h / Math.PI) + 2.0 * (b + e) * (a / 2.0 + h)
            Case 3
                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                ' The same arc correction as case 2, mirrored onto the y-axis with xs, a and c.
                SectionModulusY = 2 * (c + (a / 2.0) + _xs) ^ 2
                If _xs > a / 2.0 Then
                    Dim alfa As Double = Math.Asin((_xs - a / 2.0) / h)
                    Dim xs_b As Double = _xs - a / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("xsb = {0}", xs_b))
                    SectionModulusY = _W1y + 2.0 * (2.0 * h * alfa * xs_b - (_xs - a / 2.0) ^ 2)
                End If
                SectionModulusX = b1 / 2.0 * (b - b1 / 2.0) + Math.PI * h * (b / 2.0 + 2.0 * h / Math.PI) + 2.0 * (a + c) * (b / 2.0 + h)
            Case 4
                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                ' With only one straight run on each axis, the factor is 1 instead of the 2.0 used
                ' in cases 2 and 3, on each axis independently.
                SectionModulusX = (e + b / 2.0 + _ys) ^ 2
                If _ys > b / 2.0 Then
                    Dim alfa As Double = Math.Asin((_ys - b / 2.0) / h)
                    Dim ys_b As Double = _ys - b / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + (2.0 * h * alfa * ys_b - (_ys - b / 2.0) ^ 2)
                End If

                SectionModulusY = (c + a / 2.0 + _xs) ^ 2
                If _xs > a / 2.0 Then
                    Dim alfa As Double = Math.Asin((_xs - a / 2.0) / h)
                    Dim xs_b As Double = _xs - a / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("xsb = {0}", xs_b))
                    SectionModulusY = _W1y + (2.0 * h * alfa * xs_b - (_xs - a / 2.0) ^ 2)
                End If



            Case 5
                CoefficientKy = Getk(b, b)
                ' Round case: kx copies the ky just set, and W1y below copies W1x, so these
                ' assignments depend on that order.
                CoefficientKx = _ky
                SectionModulusX = 4.0 * (h + b / 2.0) ^ 2
                SectionModulusY = _W1x
            Case 6
                CoefficientKy = Getk(b, b)
                CoefficientKx = _ky
                SectionModulusX = 2.0 * (e + (b / 2.0) + _ys) ^ 2
                ' The arc radius here is h + b/2, so the correction applies as soon as ys is
                ' positive instead of past b/2.
                If _ys > 0 Then
                    Dim alfa As Double = Math.Asin(_ys / (h + b / 2.0))
                    Dim ys_b As Double = _ys - (h + b / 2.0) * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + 2.0 * (2.0 * (h + b / 2.0) * alfa * ys_b - (_ys) ^ 2)

                End If
                SectionModulusY = (b + 2 * h) * (b + e + h)

            Case 7

                CoefficientKy = Getk(b, b)
                CoefficientKx = _ky
                SectionModulusX = (e + b / 2.0 + _ys) ^ 2
                ' Same radius as case 6, with the correction applied separately to x (offset e)
                ' and y (offset c).
                If _ys > 0 Then
                    Dim alfa As Double = Math.Asin(_ys / (h + b / 2.0))
                    Dim ys_b As Double = _ys - (h + b / 2.0) * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + (2.0 * (h + b / 2.0) * alfa * ys_b - (_ys) ^ 2)
                End If
                SectionModulusY = (c + b / 2.0 + _xs) ^ 2
                If _xs > 0 Then
                    Dim alfa As Double = Math.Asin(_xs / (h + b / 2.0))
                    Dim xs_b As Double = _xs - (h + b / 2.0) * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("xsb = {0}", xs_b))
                    SectionModulusY = _W1y + (2.0 * (h + b / 2.0) * alfa * xs_b - (_xs) ^ 2)
                End If

            Case 8
                CoefficientKy = Getk(b, b)
                CoefficientKx = _ky
                ' The offset is 0 on both axes; W1y reuses the corrected W1x because xs equals ys.
                SectionModulusX = (0 + b / 2.0 + _ys) ^ 2
                If _ys > b / 2.0 Then
                    Dim alfa As Double = Math.Asin((_ys - b / 2.0) / h)
                    Dim ys_b As Double = _ys - b / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + (2.0 * h * alfa * ys_b - (_ys - b / 2.0) ^ 2)
                End If
                SectionModulusY = _W1x

            Case 9
                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                SectionModulusX = 2.0 * (0 + b / 2.0 + _ys) ^ 2
                If _ys > b / 2.0 Then
                    Dim alfa As Double = Math.Asin((_ys - b / 2.0) / h)
                    Dim ys_b As Double = _ys - b / 2.0 - h * Math.Sin(alfa / 2.0) ^ 2 / (alfa / 2.0)
                    _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, (alfa * 180.0 / Math.PI)))
                    _Reporting.WriteLine(String.Format("ysb = {0}", ys_b))
                    SectionModulusX = _W1x + 2.0 * (2.0 * h * alfa * ys_b - (_ys - b / 2.0) ^ 2)
                End If
                ' Only the x-modulus gets the arc correction; W1y uses a fixed expression in a, b
                ' and h.
                SectionModulusY = a ^ 2 / 4 + Math.PI * h * (a / 2.0 + 2.0 * h / Math.PI) + 2.0 * b * (a / 2.0 + h)


            Case 10

                CoefficientKy = Getk(a, b)
                CoefficientKx = Getk(b, a)
                ' la is the excess of the longer side over the shorter one and t is the straight
                ' run of the longer inner dimension. The longer direction receives the mixed
                ' straight-and-arc term and the shorter receives the rectangular-plus-square term.
                If a >= b Then

                    Dim la As Double = a - b

                    Dim t As Double = a1 - b
                    SectionModulusY = t * la - t ^ 2 / 2 + 2 * Math.PI * (b / 2.0 + h) * (b / Math.PI + 2 * h / Math.PI + la / 2.0)
                    SectionModulusX = 2.0 * t * (b / 2.0 + h) + 4.0 * (b / 2.0 + h) ^ 2
                Else
                    Dim la As Double = b - a

                    Dim t As Double = b1 - a
                    SectionModulusX = t * la - t ^ 2 / 2 + 2 * Math.PI * (a / 2.0 + h) * (a / Math.PI + 2 * h / Math.PI + la / 2.0)
                    SectionModulusY = 2.0 * t * (a / 2.0 + h) + 4.0 * (a / 2.0 + h) ^ 2


                End If

        End Select


        ' Reduzierte MEd-momente
        _MEdx -= _VEd * (_ys / 1000.0)
        ' xs and ys are in mm and the moments in kNm, hence the division by 1000. For example, VEd
        ' 500 kN and ys 40 mm reduce MEdx by 20 kNm.
        _MEdy -= _VEd * (_xs / 1000.0)

        ' Each term k * M * 1000 / VEd / W1 has units mm / mm². Multiplied by u1 in mm, it gives a
        ' dimensionless increment. Example: u1 2000, kx 0.6, MEdx 50, VEd 500, W1x 4e6 and MEdy 0
        ' give 1 + 2000 * 1.5e-5 = 1.03, which is then raised to 1.1.
        _beta = 1.0 + _u1 * Math.Sqrt((_kx * _MEdx * 1000.0 / _VEd / _W1x) ^ 2 + (_ky * _MEdy * 1000.0 / _VEd / _W1y) ^ 2)

        'Zur Abminderung der Verkehrslasten (wegen Risse im Bauzustand), or DIN 1045-1,
        'ß wird mit minimum = 1,1 begrenzt

        _beta = Math.Max(_beta, 1.1)

        ' Passes the result to the inherited Beta after the lower bound is applied.
        Beta = _beta

        ' Clears the guard before the trace output, so later property changes trigger a new run.
        _IsCalculating = False


        _Reporting.WriteLine(String.Format("VEd = {0}", _VEd))
        _Reporting.WriteLine(String.Format("MEdx = {0}", _MEdx))
        _Reporting.WriteLine(String.Format("MEdy = {0}", _MEdy))
        _Reporting.WriteLine(String.Format("u = {0}", _u1))
        _Reporting.WriteLine(String.Format("xs = {0}", _xs))
        _Reporting.WriteLine(String.Format("ys = {0}", _ys))
        _Reporting.WriteLine(String.Format("kx = {0}", _kx))
        _Reporting.WriteLine(String.Format("ky = {0}", _ky))

        _Reporting.WriteLine(String.Format("W1x = {0}", _W1x))
        _Reporting.WriteLine(String.Format("W1y = {0}", _W1y))
        _Reporting.WriteLine(String.Format("Beta = {0}", _beta))
        _Reporting.WriteLine("------------------------")
        _Reporting.WriteLine("")
        ' Flushes the trace lines written during this run to the reporting service.
        _Reporting.Refresh()

    End Sub

    ''' <summary>
    ''' k grows with the side ratio c1/c2 and is clamped. Above a ratio of 1 it rises 0.1 per unit
    ''' up to 0.8; at or below 1 it falls 0.3 per unit down to 0.45. Examples: (1,1) gives 0.6,
    ''' (2,1) gives 0.7, (4,1) gives 0.8 (capped from 0.9), and (1,2) gives 0.45.
    ''' </summary>
    Private Function Getk(c1 As Double, c2 As Double) As Double


        If c1 > c2 Then
            Return Math.Min(0.6 + (((c1 / c2) - 1) * 0.1), 0.8)
        Else
            Return Math.Max(0.6 + (((c1 / c2) - 1) * 0.3), 0.45)
        End If
    End Function

    ''' <inheritdoc />
    Protected Overrides Sub ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' "IModel" rebinds position before resolving the calculation, because Calculation reads
        ' position. A design-code change only re-resolves the strategy. Each listed geometry or
        ' load property triggers only a recalculation, and unlisted properties are ignored.
        Select Case e.PropertyName
            Case "IModel"
                position = DirectCast(viewController.Model, HDBPosition)
                _designCodeCalculation = GetDesignCodeCalculation()
                Calculation()

            Case "Common.DesignCode"
                _designCodeCalculation = GetDesignCodeCalculation()
                Calculation()

            Case "StaticLoad.Mx", "StaticLoad.My", "StaticLoad.VEd", "Column.a", "Column.b", "Column.c", "Column.e", "Common.UnitCase", "Slab.dm",
                 "StaticLoad.eOutOfCenter", "StaticLoad.eOutOfCenterY", "StaticLoad.IsMoment", "Column.PenetrationDepth", "Column.IsEdgeDown", "Column.IsEdgeUp",
                 "Column.IsEdgeRight", "Column.IsEdgeLeft"

                Calculation()
        End Select


    End Sub

End Class
