' Computes a load increase factor, Beta, from the control perimeter around a column and keeps it
' current as the model changes. Model property notifications refetch the design code kernel from
' the calculation service, then dispatch on the product. FDB gets the perimeter length, centroid
' offsets and W1 values from closed-form formulas for each UnitCase. Other products take them from
' PerimeterFactory. Both paths reconcile moments with eccentricities on StaticLoad, take the shear
' factors from Getk, fold them into Beta with a floor of 1.1, and write the values to the
' reporting service. Every run rewrites the shared fields, and _IsCalculating blocks nested runs.
Imports System.ComponentModel
Imports SellaVia.Measurement
Imports SOLRITO.Perimeter.Contracs
Imports SOLRITO.Perimeter.Calculation
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SOLRITO.Project

<LoadIncreaseProvider("ALL", "ETA, ETAD, ETANOR, ETAA, ETASWE, ETAFR, ETAIT, ETANL, ETAPL, ETAES", "Default, EC2")> _
    Public Class LoadIncreaseFromPerimeterETA
        Inherits LoadIncreaseBase
        Implements ILoadIncreaseETA

        ''' <summary>
        ''' Design shear force in kN and design moments in kNm as used by the last run; after the
        ''' centroid step they also contain the VEd times centroid offset term.
        ''' </summary>
        Private _MEdx As Double = 0, _MEdy As Double = 0, _VEd As Double = 0
        ''' <summary>
        ''' Shear factors (dimensionless), control perimeter length u1 in mm and W1 values in mm².
        ''' </summary>
        Private _kx As Double = 0, _ky As Double = 0, _u1 As Double = 0, _W1x As Double = 0, _W1y As Double = 0
        ''' <summary>
        ''' _beta is the last computed factor; _xs and _ys are perimeter centroid offsets in mm and
        ''' stay zero in every case that computes none.
        ''' </summary>
        Private _beta As Double = 0, _xs As Double = 0, _ys As Double = 0

        ''' <summary>
        ''' Supplies the column dimensions and, outside FDB, the perimeter model; while it is
        ''' Nothing both calculation methods return without touching any result.
        ''' </summary>
        Private _designCodeCalculation As Calculation.Kernel.DesignCodeMethodBase
        Private _Reporting As SellaVia.TestWriter.Contracts.IReportingService = ReportingServiceFactory.GetReportingService
        ''' <summary>
        ''' Set for the length of a run so that any ModelPropertyChanged call triggered by the run's
        ''' own writes to StaticLoad or Beta returns at once instead of starting a nested run.
        ''' </summary>
        Private _IsCalculating As Boolean = False

        Public Sub New(applicationService As IApplicationService)
            MyBase.New(applicationService)
        End Sub

#Region " Public Properties "
        Public ReadOnly Property kx As Double Implements ILoadIncreaseETA.kx
            Get
                Return _kx
            End Get
        End Property

        Public ReadOnly Property ky As Double Implements ILoadIncreaseETA.ky
            Get
                Return _ky
            End Get
        End Property

        ''' <summary>
        ''' Values are stored in the base units mm² (W1) and mm (xs, ys), and each getter converts
        ''' from that base unit into the unit the caller asks for.
        ''' </summary>
        Public ReadOnly Property W1x(unit As MeasurementUnit(Of Surface)) As Double Implements ILoadIncreaseETA.W1x
            Get
                Return MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Convert(_W1x, Surface.mm2, unit)
            End Get
        End Property

        Public ReadOnly Property W1y(unit As MeasurementUnit(Of Surface)) As Double Implements ILoadIncreaseETA.W1y
            Get
                Return MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Convert(_W1y, Surface.mm2, unit)
            End Get
        End Property

        Public ReadOnly Property xs(unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseETA.xs
            Get
                Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_xs, Linear.mm, unit)
            End Get
        End Property

        Public ReadOnly Property ys(unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseETA.ys
            Get
                Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_ys, Linear.mm, unit)
            End Get
        End Property
#End Region
#Region " Protected Properties "
        ''' <summary>
        ''' Each protected setter stores the value and raises a change notification only when it
        ''' differs from the stored value by more than eps. The runs zero the backing fields
        ''' directly beforehand, so the comparison is made against zero and not against the previous
        ''' run's result.
        ''' </summary>
        Protected WriteOnly Property ShearFactorX As Double
            Set(value As Double)
                If Math.Abs(_kx - value) > eps Then
                    _kx = value
                    OnPropertyChanged("kx")
                End If
            End Set
        End Property
        Protected WriteOnly Property ShearFactorY As Double
            Set(value As Double)
                If Math.Abs(_ky - value) > eps Then
                    _ky = value
                    OnPropertyChanged("ky")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Overloads the public parameterised W1x by having no parameter; the runs assign through
        ''' this setter but read the raw mm² value back from _W1x.
        ''' </summary>
        Protected WriteOnly Property W1x As Double
            Set(value As Double)
                If Math.Abs(_W1x - value) > eps Then
                    _W1x = value
                    OnPropertyChanged("W1x")
                End If
            End Set
        End Property
        Protected WriteOnly Property W1y As Double
            Set(value As Double)
                If Math.Abs(_W1y - value) > eps Then
                    _W1y = value
                    OnPropertyChanged("W1y")
                End If
            End Set
        End Property
#End Region

        ''' <summary>
        ''' A strategy that is itself a DesignCodeMethodBase is returned directly, and a
        ''' multiple-calculation strategy yields its BaseCalculation. Any other strategy, or no
        ''' calculation service, gives Nothing, which disables Calculation_FDB and Calculation_HDB.
        ''' </summary>
        Private Function GetDesignCodeCalculation() As Calculation.Kernel.DesignCodeMethodBase
            If Not calculationService Is Nothing Then
                If TypeOf (calculationService.CalculationStrategy) Is Calculation.Kernel.DesignCodeMethodBase Then
                    Return calculationService.CalculationStrategy
                ElseIf TypeOf (calculationService.CalculationStrategy) Is Calculation.Kernel.IDesignCodeMultipleCalculation Then
                    Dim designCodeMultipleCalculation As Calculation.Kernel.IDesignCodeMultipleCalculation = calculationService.CalculationStrategy
                    Return designCodeMultipleCalculation.BaseCalculation
                End If
            End If
            Return Nothing
        End Function

        Protected Overrides Sub ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' A new model replaces position and the kernel, so both are refreshed before
                ' recalculating; position must be set first because Calculation reads
                ' position.Common.Product.
                Case "IModel"
                    position = CType(CType(viewController, IController).Model, HDBPosition)
                    _designCodeCalculation = GetDesignCodeCalculation()
                    Calculation()
                Case "Common.DesignCode", "Arrangement.Art"
                    ' The calculation service swaps its strategy on the element type too (HDB-Z has
                    ' no kernel method, so its load increase is left as it is).
                    _designCodeCalculation = GetDesignCodeCalculation()
                    Calculation()
                ' Geometry, unit case and load inputs only change values, not the strategy, so the
                ' cached kernel is reused.
                Case "StaticLoad.Mx", "StaticLoad.My", "StaticLoad.VEd", "Column.a", "Column.b", "Column.c", _
                   "Column.e", "Common.UnitCase", "Slab.dm", "StaticLoad.eOutOfCenter", "StaticLoad.eOutOfCenterY", "StaticLoad.IsMoment", "Column.PenetrationDepth", "Column.c_Angle", "Column.e_Angle", "Column.IsEdgeDown", "Column.IsEdgeUp", "Column.IsEdgeRight", "Column.IsEdgeLeft"
                    Calculation()
            End Select
        End Sub

        ''' <summary>
        ''' Only FDB uses the closed-form path; every other product value, including unknown ones,
        ''' goes to the perimeter factory path.
        ''' </summary>
        Private Sub Calculation()
            Select Case position.Common.Product
                Case EProduct.FDB
                    Calculation_FDB()
                Case Else
                    Calculation_HDB()
            End Select
        End Sub

        Private Sub Calculation_HDB()
            ' Returns without changing Beta when a run is already in progress or no kernel is
            ' available.
            If _IsCalculating Then Return
            If _designCodeCalculation Is Nothing Then Return
            _IsCalculating = True

            Dim b As Double, c As Double
            Dim b1 As Double, c1 As Double
            Dim a As Double, e As Double
            ' ad in mm is twice the difference of slab dm and column penetration depth, e.g. dm
            ' 200 and depth 20 give ad = 360.
            Dim ad As Double = 2 * (position.Geometry.Slab.dm(Linear.mm) - position.Geometry.Column.PenetrationDepth(Linear.mm))

            ' Zeroed directly, bypassing the setters, so values a case does not compute, such as
            ' xs or ys, read as zero afterwards.
            _xs = 0
            _ys = 0
            _W1x = 0
            _W1y = 0
            _kx = 0
            _ky = 0


            ' Column dimensions come from the kernel: rectangular cases take b and c from its a
            ' and b, while cases 5 to 8 use its a for both. Any other UnitCase leaves b and c at
            ' zero.
            Select Case position.Common.UnitCase
                Case 1, 10
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.b
                    b1 = _designCodeCalculation.a1
                    c1 = _designCodeCalculation.b1
                Case 2, 3, 4, 9
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.b
                    b1 = _designCodeCalculation.a1
                    c1 = _designCodeCalculation.b1
                Case 5, 6, 7
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.a
                Case 8
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.a
            End Select

            a = _designCodeCalculation.c
            e = _designCodeCalculation.e

            ' Moment and eccentricity are kept consistent on StaticLoad. When moments are given, e
            ' = M / VEd in m (kNm / kN); e.g. VEd 500 kN and Mx 50 kNm give e = 0.1 m. Otherwise M
            ' = VEd × e is written back.
            _VEd = position.Loads.StaticLoad.VEd(Pointload.kN)
            If (position.Loads.StaticLoad.IsMoment) Then
                _MEdx = position.Loads.StaticLoad.Mx(PointMoment.kNm)
                _MEdy = position.Loads.StaticLoad.M_Y(PointMoment.kNm)
                ' A zero shear force cannot define an eccentricity, so both are set to zero
                ' instead of dividing.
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

            ' The perimeter is built from the kernel's perimeter model at distance ad; the
            ' distribution object derived from it supplies the centroid offsets and W1 values used
            ' below.
            Dim perimeter As SOLRITO.Perimeter.Contracs.IPerimeter = PerimeterFactory.CreatePerimeter(_designCodeCalculation.PerimeterModel, ad, False)
            Dim ShearDistribution As IPlasticShearStessDistributionValues = PerimeterFactory.CreatePlasticShearStessDistributionValues(perimeter)
            ' Getk(b, c) feeds ky and Getk(c, b) feeds kx, so the factor for each direction
            ' depends on the side ratio seen from that direction.
            Select Case position.Common.UnitCase
                Case 1
                    'Rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
                Case 2
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
                Case 3
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
                Case 4
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
                Case 5
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ' Reads _ky, which the ShearFactorY setter on the line before has just stored,
                    ' so these two statements must stay in this order.
                    ShearFactorX = _ky
                Case 6
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky
                Case 7
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky
                Case 8
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky
                Case 9
                    'Innenkreis
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
                Case 10
                    'Innen Rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)
            End Select

            ' u1 and the offsets are in mm; W1x and W1y go through the setters so that listeners
            ' are notified.
            _u1 = perimeter.length
            _xs = ShearDistribution.xs
            _ys = ShearDistribution.ys

            W1x = ShearDistribution.W1x
            W1y = ShearDistribution.W1y

            ' ys and xs are in mm, so dividing by 1000 turns VEd × offset into kNm; this path adds
            ' the ys term to MEdx and subtracts the xs term from MEdy.
            _MEdx += _VEd * (_ys / 1000)
            _MEdy -= _VEd * (_xs / 1000)

            ' MEd × 1000 / VEd is the eccentricity in mm, and u1 / W1 is in 1/mm, so each squared
            ' term is dimensionless. E.g. u1 3769.9, kx 0.6, MEdx 50, VEd 500, W1x 1,440,000 and
            ' MEdy 0 give 1 + 3769.9 × 0.6 × 100 / 1,440,000 ≈ 1.157.
            _beta = 1 + _u1 * Math.Sqrt((_kx * _MEdx * 1000.0 / _VEd / _W1x) ^ 2 + (_ky * _MEdy * 1000.0 / _VEd / _W1y) ^ 2)
            ' Results below 1.1, including those for a load without moment, are raised to 1.1.
            _beta = Math.Max(_beta, 1.1)

            ' Beta is assigned while the flag is still set, so a recalculation triggered by this
            ' assignment is ignored.
            Me.Beta = _beta
            _IsCalculating = False

            ' Reporting happens after the flag is cleared and uses the final shifted moments.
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
            _Reporting.Refresh()
        End Sub

        ''' <summary>
        ''' Same flow as Calculation_HDB, but the perimeter length, centroid offsets and W1 values
        ''' come from explicit formulas for each UnitCase instead of PerimeterFactory.
        ''' </summary>
        Private Sub Calculation_FDB()

            If _IsCalculating Then Return
            If _designCodeCalculation Is Nothing Then Return
            _IsCalculating = True

            _Reporting.WriteLine("")
            _Reporting.WriteLine("--- Loadincrease EC2 ---")

            Dim IsBladeColumn As Boolean = _designCodeCalculation.IsBladeColumn


            Dim c3 As Double = 0#
            Dim c2 As Double = 0

            Dim b As Double, c As Double
            Dim b1 As Double, c1 As Double
            Dim a As Double, e As Double
            Dim ad As Double = 2 * (position.Geometry.Slab.dm(Linear.mm) - position.Geometry.Column.PenetrationDepth(Linear.mm))

            _xs = 0
            _ys = 0
            _W1x = 0
            _W1y = 0
            _kx = 0
            _ky = 0

            Select Case position.Common.UnitCase
                Case 1, 10
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.b
                    b1 = _designCodeCalculation.a1
                    c1 = _designCodeCalculation.b1
                Case 2, 3, 4, 9
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.b
                    b1 = _designCodeCalculation.a1
                    c1 = _designCodeCalculation.b1
                Case 5, 6, 7
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.a
                Case 8
                    b = _designCodeCalculation.a
                    c = _designCodeCalculation.a
            End Select

            ' c3 and c2 take the kernel's c and e and enter the formulas below as straight lengths
            ' added to the perimeter, c3 with b and c2 with c.
            c3 = _designCodeCalculation.c
            c2 = _designCodeCalculation.e

            _VEd = position.Loads.StaticLoad.VEd(Pointload.kN)
            If (position.Loads.StaticLoad.IsMoment) Then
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

            ' u1 is the control perimeter length in mm. Case 1, e.g. b1 = c1 = 300 and ad = 400: 2
            ' × 600 + 800π ≈ 3713.3.
            Select Case position.Common.UnitCase
                Case 1
                    'Rechteck
                    _u1 = 2 * (b1 + c1) + 2 * ad * Math.PI
                Case 2
                    'Innen rechteck
                    _u1 = 2 * c + b1 + Math.PI * ad + 2 * c2

                    ' Each offset has the form Σ(segment length × lever arm) / u1 minus half the
                    ' column side, which moves the reference point from the perimeter's edge to
                    ' the column centre.
                    _ys = (c ^ 2 + b1 * (c + ad) + ad * Math.PI * (c + 2 * ad / Math.PI) - c2 ^ 2) / _u1 - c / 2

                Case 3
                    'Innen rechteck
                    _u1 = 2 * b + c1 + Math.PI * ad + 2 * c3
                    _xs = (b ^ 2 + c1 * (b + ad) + ad * Math.PI * (b + 2 * ad / Math.PI) - c3 ^ 2) / _u1 - b / 2

                Case 4
                    'Innen Rechteck
                    _u1 = b + c + (Math.PI / 2) * ad + c3 + c2
                    _xs = (b ^ 2 / 2 + c * (b + ad) + (Math.PI / 2) * ad * (b + 2 * ad / Math.PI) - c3 ^ 2 / 2 + c2 * (b + ad)) / _u1 - b / 2
                    _ys = ((b + c3) * (c + ad) + c ^ 2 / 2 + (Math.PI / 2) * ad * (c + 2 * ad / Math.PI) - c2 ^ 2 / 2) / _u1 - c / 2
                Case 5
                    'Kreis
                    _u1 = (b + 2 * ad) * Math.PI
                Case 6
                    'Kreis
                    _u1 = Math.PI * (ad + c / 2) + c + 2 * c2
                    _ys = (Math.PI * (ad + c / 2) * (2 / Math.PI * (ad + c / 2) + c / 2) + c ^ 2 / 4 - c2 ^ 2) / _u1 - c / 2
                Case 7
                    'Kreis
                    _u1 = (Math.PI / 2) * (ad + c / 2) + c + c3 + c2

                    _xs = ((Math.PI / 2) * (c / 2 + ad) * (c / 2 + 2 / Math.PI * (ad + c / 2)) + c ^ 2 / 8 + (c2 + c / 2) * (c + ad) - c3 ^ 2 / 2) / _u1 - c / 2
                    _ys = ((Math.PI / 2) * (c / 2 + ad) * (c / 2 + 2 / Math.PI * (ad + c / 2)) + c ^ 2 / 8 + (c3 + c / 2) * (c + ad) - c2 ^ 2 / 2) / _u1 - c / 2

                Case 8
                    'Innenkreis
                    _u1 = 2 * c + (Math.PI / 2) * ad

                    ' E.g. c = 400 and ad = 400: u1 ≈ 800 + 628.3 = 1428.3, and the numerator ≈
                    ' 80,000 + 320,000 + 411,330, so xs ≈ 811,330 / 1428.3 − 200 ≈ 368. The shape
                    ' is symmetric, so ys equals xs.
                    _xs = (c ^ 2 / 2 + c * (c + ad) + (Math.PI / 2) * ad * (c + 2 * ad / Math.PI)) / _u1 - c / 2
                    _ys = _xs

                Case 9
                    'Innenkreis
                    _u1 = 2 * c + b + Math.PI * ad

                    _ys = (c ^ 2 + b * (c + ad) + Math.PI * ad * (c + 2 * ad / Math.PI)) / _u1 - c / 2
                Case 10
                    'Innen Rechteck
                    If b >= c Then
                        _u1 = (c1 + 2 * ad) * Math.PI + 2 * (b1 - c1)
                    Else
                        _u1 = (b1 + 2 * ad) * Math.PI + 2 * (c1 - b1)
                    End If
            End Select


            ' Shear factors are assigned first, then the W1 values for each case; W1 is in mm².
            Select Case position.Common.UnitCase
                Case 1
                    'Rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    ' Closed-form W1 for a full rectangular perimeter; e.g. b = c = b1 = c1 = 300
                    ' and ad = 400 give W1y ≈ 45,000 + 240,000 + 90,000 + 376,991 + 640,000 ≈
                    ' 1,392,000.
                    W1y = b1 * (b - b1 / 2) + 2 * c1 * ad + b * c1 + Math.PI * ad * b + 4 * ad ^ 2
                    W1x = c1 * (c - c1 / 2) + 2 * b1 * ad + b1 * c + Math.PI * ad * c + 4 * ad ^ 2
                Case 2
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    ' Cases 2, 3, 6 and 9 double the squared term and the arc correction, while
                    ' cases 4, 7 and 8 take them once.
                    W1x = 2 * (c2 + c / 2 + _ys) ^ 2

                    ' Only when the centroid lies beyond the column face does part of the arc fall
                    ' on the other side, and the term below corrects for that part.
                    If _ys > c / 2 Then
                        ' Math.Asin needs (_ys − c/2) / ad within −1 to 1, so this branch assumes
                        ' the centroid shift beyond the face does not exceed ad.
                        Dim alfa As Double = Math.Asin((_ys - c / 2) / ad)
                        ' ysb is the shift reduced by the arc's own centroid term,
                        ' ad·sin²(α/2)/(α/2); the guard above keeps α above zero, so the division
                        ' is defined.
                        Dim ysb As Double = _ys - c / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + 2 * (2 * ad * alfa * ysb - (_ys - c / 2) ^ 2)
                    End If


                    W1y = b1 / 2 * (b - b1 / 2) + Math.PI * ad * (b / 2 + 2 * ad / Math.PI) + 2 * (c + c2) * (b / 2 + ad)
                Case 3
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    W1y = 2 * (c3 + b / 2 + _xs) ^ 2

                    If _xs > b / 2 Then
                        Dim alfa As Double = Math.Asin((_xs - b / 2) / ad)
                        Dim xsb As Double = _xs - b / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("xsb = {0}", xsb))
                        W1y = _W1y + 2 * (2 * ad * alfa * xsb - (_xs - b / 2) ^ 2)
                    End If
                    W1x = c1 / 2 * (c - c1 / 2) + Math.PI * ad * (c / 2 + 2 * ad / Math.PI) + 2 * (b + c3) * (c / 2 + ad)
                Case 4
                    'Innen Rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    ' Same construction as case 2, but the squared term and the correction are
                    ' taken once instead of doubled.
                    W1x = ((c2 + c / 2 + _ys) ^ 2)

                    If _ys > c / 2 Then
                        Dim alfa As Double = Math.Asin((_ys - c / 2) / ad)
                        Dim ysb As Double = _ys - c / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + (2 * ad * alfa * ysb - (_ys - c / 2) ^ 2)
                    End If

                    W1y = ((c3 + b / 2 + _xs) ^ 2)

                    If _xs > b / 2 Then
                        Dim alfa As Double = Math.Asin((_xs - b / 2) / ad)
                        Dim xsb As Double = _xs - b / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("xsb = {0}", xsb))
                        W1y = _W1y + (2 * ad * alfa * xsb - (_xs - b / 2) ^ 2)
                    End If
                Case 5
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ' Same ordering rule as in the other path: _ky was stored by the previous
                    ' line.
                    ShearFactorX = _ky
                    ' E.g. c = 400 and ad = 400 give 4 × 600² = 1,440,000; W1y copies the stored
                    ' _W1x, so both directions are equal.
                    W1x = 4 * (ad + c / 2) ^ 2
                    W1y = _W1x
                Case 6
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky

                    W1x = 2 * (c2 + c / 2 + _ys) ^ 2
                    ' The round cases measure the arc from the column centre with radius ad + c/2,
                    ' so the test is against zero instead of c/2.
                    If _ys > 0 Then
                        Dim alfa As Double = Math.Asin(_ys / (ad + c / 2))
                        Dim ysb As Double = _ys - (ad + c / 2) * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + 2 * (2 * (ad + c / 2) * alfa * ysb - (_ys) ^ 2)
                    End If

                    W1y = (c + 2 * ad) * (c + c2 + ad)
                Case 7
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky

                    W1x = (c2 + c / 2 + _ys) ^ 2
                    If _ys > 0 Then
                        Dim alfa As Double = Math.Asin(_ys / (ad + c / 2))
                        Dim ysb As Double = _ys - (ad + c / 2) * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + (2 * (ad + c / 2) * alfa * ysb - (_ys) ^ 2)
                    End If

                    W1y = (c3 + c / 2 + _xs) ^ 2
                    If _xs > 0 Then
                        Dim alfa As Double = Math.Asin(_xs / (ad + c / 2))
                        Dim xsb As Double = _xs - (ad + c / 2) * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, xsb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("xsb = {0}", xsb))
                        W1y = _W1y + (2 * (ad + c / 2) * alfa * xsb - (_xs) ^ 2)
                    End If
                Case 8
                    'Kreis
                    ShearFactorY = Getk(c, c)
                    ShearFactorX = _ky

                    ' The leading 0 takes the place of the c2 term used by the other cases.
                    W1x = (0 + c / 2 + _ys) ^ 2
                    If _ys > c / 2 Then
                        Dim alfa As Double = Math.Asin((_ys - c / 2) / ad)
                        Dim ysb As Double = _ys - c / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + (2 * ad * alfa * ysb - (_ys - c / 2) ^ 2)
                    End If
                    W1y = _W1x
                Case 9
                    'Innenkreis
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    W1x = 2 * (0 + c / 2 + _ys) ^ 2

                    If _ys > c / 2 Then
                        Dim alfa As Double = Math.Asin((_ys - c / 2) / ad)
                        Dim ysb As Double = _ys - c / 2 - ad * Math.Sin(alfa / 2) ^ 2 / (alfa / 2)
                        _Reporting.WriteLine(String.Format("Alfa, ysb = {0} = {1}°", alfa, alfa * 180 / Math.PI))
                        _Reporting.WriteLine(String.Format("ysb = {0}", ysb))
                        W1x = _W1x + 2 * (2 * ad * alfa * ysb - (_ys - c / 2) ^ 2)
                    End If

                    ' W1y for this case has no straight extension term and uses b alone.
                    W1y = b ^ 2 / 4 + Math.PI * ad * (b / 2 + 2 * ad / Math.PI) + 2 * c * (b / 2 + ad)

                Case 10
                    'Innen rechteck
                    ShearFactorY = Getk(b, c)
                    ShearFactorX = Getk(c, b)

                    ' e3 is the difference of the two sides and e2 the kernel side minus the
                    ' shorter side; the W1 along the longer side gets the round-end formula.
                    If b >= c Then
                        Dim e3 As Double = b - c
                        Dim e2 As Double = b1 - c
                        W1y = e2 * e3 - e2 ^ 2 / 2 + 2 * Math.PI * (c / 2 + ad) * (c / Math.PI + 2 * ad / Math.PI + e3 / 2)
                        W1x = 2 * e2 * (c / 2 + ad) + 4 * (c / 2 + ad) ^ 2
                    Else
                        Dim e3 As Double = c - b
                        Dim e2 As Double = c1 - b
                        W1x = e2 * e3 - e2 ^ 2 / 2 + 2 * Math.PI * (b / 2 + ad) * (b / Math.PI + 2 * ad / Math.PI + e3 / 2)
                        W1y = 2 * e2 * (b / 2 + ad) + 4 * (b / 2 + ad) ^ 2
                    End If

            End Select

            ' Unlike the HDB path, both offsets are subtracted here; e.g. VEd 500 kN and ys 368 mm
            ' remove 184 kNm from MEdx.
            _MEdx -= _VEd * (_ys / 1000)
            _MEdy -= _VEd * (_xs / 1000)

            ' Same combination and 1.1 floor as in Calculation_HDB, using this path's u1 and W1
            ' values.
            _beta = 1 + _u1 * Math.Sqrt((_kx * _MEdx * 1000.0 / _VEd / _W1x) ^ 2 + (_ky * _MEdy * 1000.0 / _VEd / _W1y) ^ 2)
            _beta = Math.Max(_beta, 1.1)

            ' Assigned before the flag is cleared, so change handling triggered by Beta cannot
            ' start a nested run.
            Me.Beta = _beta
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
            _Reporting.Refresh()

        End Sub

        ''' <summary>
        ''' Side ratio to factor: when c1 &gt; c2 the factor rises by 0.1 per unit of ratio above 1
        ''' up to 0.8, otherwise it falls by 0.3 per unit below 1 down to 0.45. E.g. 400/200 gives
        ''' 0.7, 900/300 gives 0.8, 300/300 gives 0.6, 200/400 gives 0.45, and 100/400 gives 0.375,
        ''' which is raised to 0.45.
        ''' </summary>
        Private Function Getk(c1 As Double, c2 As Double) As Double
            If c1 > c2 Then
                Return Math.Min(0.6 + (c1 / c2 - 1) * 0.1, 0.8)
            Else
                Return Math.Max(0.6 + (c1 / c2 - 1) * 0.3, 0.45)
            End If
        End Function
    End Class
