' Computes the SIA 262:2013 load increase factor for a column from the design shear force, the
' moments or given eccentricities, and the control perimeter of the design-code calculation.
' ModelPropertyChanged reruns Calculation on relevant model changes. Calculation clears cached
' values, derives the critical width b, and for edge and corner unit cases shifts the perimeter
' centroid to x0/y0. It then forms the eccentricity relative to that centroid and sets beta = 1/(1
' + e_u/b), capped at 0.9. Lengths are kept in metres and converted in the public getters. The
' protected setters raise PropertyChanged only on a change beyond eps, and some also write values
' back into the model's static load.
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Project
Imports SellaVia.TestWriter.Contracts

<LoadIncreaseProvider("ALL", "SIA 262:2013, SIA 262:2013 03", "Shearheads, achsoffernerControl")>
Public Class LoadIncreaseSIA2622013
    Inherits LoadIncreaseBase
    Implements ILoadIncreaseSIA2622013
    ''' <summary>
    ''' Design moments in kNm and shear force in kN, as read from the static load.
    ''' </summary>
    Private _MEdx As Double = 0
    Private _MEdy As Double = 0
    Private _VEd As Double = 0
    Private _kx As Double = 0
    Private _ky As Double = 0
    ''' <summary>
    ''' Length of the control perimeter, in the same units as the design-code geometry (mm before
    ''' the later division by 1000).
    ''' </summary>
    Private _u1 As Double = 0
    Private _W1x As Double = 0
    Private _W1y As Double = 0
    Private _beta As Double = 0
    ''' <summary>
    ''' Offset of the control-perimeter centroid from the column centre, stored in metres after
    ''' CalculationFollowingPlasticShearStressDistribution divides by 1000.
    ''' </summary>
    Private _xs As Double = 0
    Private _ys As Double = 0
    Private _designCodeCalculation As SIA2622013Calculation
    Private _Reporting As IReportingService = ReportingServiceFactory.GetReportingService
    Private m_lcx As Double
    Private m_lcy As Double
    ''' <summary>
    ''' _eu/_eux/_euy are the load eccentricities from the column centre. _e_u/_e_ux/_e_uy are the
    ''' same measured from the perimeter centroid (_xs, _ys). All are in metres.
    ''' </summary>
    Private _eu As Double
    Private _eux As Double
    Private _euy As Double
    Private _e_u As Double
    Private _e_ux As Double
    Private _e_uy As Double
    ''' <summary>
    ''' Critical width in metres, set from the design-code critical area in Set_b_Values.
    ''' </summary>
    Private _b As Double
    Private _M As Double
#Region "Constructors"
    Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub
#End Region
#Region "Public Members"
    ''' <summary>
    ''' The public getters return values stored in metres, converted to the requested unit.
    ''' </summary>
    Public ReadOnly Property ResultantEccentricity(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.e_u
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_e_u, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property RelativeEccentricityX(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.e_ux
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_e_ux, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property RelativeEccentricityY(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.e_uy
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_e_uy, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property Eccentricity(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.eu
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_eu, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property EccentricityX(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.eux
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_eux, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property EccentricityY(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.euy
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_euy, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property x0(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.x0
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_xs, Linear.m, unit)
        End Get
    End Property
    Public ReadOnly Property y0(ByVal unit As MeasurementUnit(Of Linear)) As Double Implements ILoadIncreaseSIA2622013.y0
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(_ys, Linear.m, unit)
        End Get
    End Property
#End Region
#Region "Protected Members"
    Protected Overrides WriteOnly Property Beta As Double
        Set(value As Double)
            ' Besides a change larger than eps, a value of zero also forces the store and the
            ' notification. A reset to zero is therefore announced even when the stored value is
            ' already zero.
            If Math.Abs(Me.m_LoadIncrease - value) > Me.eps Or value = 0 Then
                Me.m_LoadIncrease = value
                Me.OnPropertyChanged("LoadIncrease")
            End If

        End Set
    End Property
    Protected WriteOnly Property ShearEd As Double
        Set(value As Double)
            If Math.Abs(Me._VEd - value) > Me.eps Or value = 0 Then
                Me._VEd = value
                Me.OnPropertyChanged("Vd")
            End If
        End Set
    End Property
    Protected WriteOnly Property Moment As Double
        Set(value As Double)
            If Math.Abs(Me._M - value) > Me.eps Or value = 0 Then
                Me._M = value
                Me.OnPropertyChanged("M")
            End If
        End Set
    End Property
    Protected WriteOnly Property ResultantEccentricity As Double
        Set(value As Double)
            If Math.Abs(Me._e_u - value) > Me.eps Or value = 0 Then
                Me._e_u = value
                Me.OnPropertyChanged("e_u")
            End If
        End Set
    End Property
    Protected WriteOnly Property EccentricityX As Double
        Set(value As Double)
            ' Unlike the other setters, this also writes the value into the model's eOutOfCenter.
            ' viewController is disabled around the write and its prior Enabled value is restored
            ' rather than set to True.
            If Math.Abs(Me._eux - value) > Me.eps Or value = 0 Then
                Me._eux = value
                Dim lock As Boolean = viewController.Enabled
                viewController.Enabled = False
                Me.position.Loads.StaticLoad.eOutOfCenter(Linear.m) = value
                viewController.Enabled = lock
                Me.OnPropertyChanged("eux")
            End If
        End Set
    End Property
    Protected WriteOnly Property EccentricityY As Double
        Set(value As Double)
            If Math.Abs(Me._euy - value) > Me.eps Or value = 0 Then
                Me._euy = value
                Dim lock As Boolean = viewController.Enabled
                viewController.Enabled = False
                ' Same pattern as EccentricityX, targeting eOutOfCenterY.
                Me.position.Loads.StaticLoad.eOutOfCenterY(Linear.m) = value
                viewController.Enabled = lock
                Me.OnPropertyChanged("euy")
            End If
        End Set
    End Property
    Protected WriteOnly Property Eccentricity As Double
        Set(value As Double)
            If Math.Abs(Me._eu - value) > Me.eps Or value = 0 Then
                Me._eu = value
                Me.OnPropertyChanged("eu")
            End If
        End Set
    End Property
    Protected WriteOnly Property RelativeEccentricityX As Double
        Set(value As Double)
            If Math.Abs(Me._e_ux - value) > Me.eps Or value = 0 Then
                Me._e_ux = value
                Me.OnPropertyChanged("e_ux")
            End If
        End Set
    End Property
    Protected WriteOnly Property RelativeEccentricityY As Double
        Set(value As Double)
            If Math.Abs(Me._e_uy - value) > Me.eps Or value = 0 Then
                Me._e_uy = value
                Me.OnPropertyChanged("e_uy")
            End If
        End Set
    End Property
    Protected WriteOnly Property LoadCentroidX As Double
        Set(value As Double)
            ' LoadCentroidX, LoadCentroidY and CriticalWidth have no zero clause, so setting 0
            ' over a stored 0 raises nothing.
            If Math.Abs(Me.m_lcx - value) > Me.eps Then
                Me.m_lcx = value
                Me.OnPropertyChanged("lcx")
            End If
        End Set
    End Property
    Protected WriteOnly Property LoadCentroidY As Double
        Set(value As Double)
            If Math.Abs(Me.m_lcy - value) > Me.eps Then
                Me.m_lcy = value
                Me.OnPropertyChanged("lcy")
            End If
        End Set
    End Property
    Protected WriteOnly Property CriticalWidth As Double
        Set(value As Double)
            If Math.Abs(Me._b - value) > Me.eps Then
                Me._b = value
                Me.OnPropertyChanged("b")
            End If
        End Set
    End Property
#End Region
#Region "Private Members"
    ''' <summary>
    ''' Finds the SIA 262:2013 calculation behind the current calculation strategy, either directly
    ''' or through the selected variant of a variants strategy. It returns Nothing without a service
    ''' or for any other strategy type, and callers then skip the critical width and centroid steps.
    ''' </summary>
    Private Function GetDesignCodeCalculation() As SIA2622013Calculation

        If calculationService IsNot Nothing Then

            If TypeOf (calculationService.CalculationStrategy) Is DesignCodeMethodBase Then
                ' A DesignCodeMethodBase strategy must be a SIA2622013Calculation here, otherwise
                ' DirectCast throws InvalidCastException.
                Return DirectCast(calculationService.CalculationStrategy, SIA2622013Calculation)
            ElseIf TypeOf (calculationService.CalculationStrategy) Is IDesignCodeVariantsCalculation Then
                Return DirectCast(DirectCast(calculationService.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, SIA2622013Calculation)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Resets the geometry-derived and eccentricity fields. _VEd, the moments and _M are not
    ''' touched; Calculation rereads them.
    ''' </summary>
    Private Sub Clear()
        _xs = 0
        _ys = 0
        _W1x = 0
        _W1y = 0
        _kx = 0
        _ky = 0
        _eu = 0
        _eux = 0
        _euy = 0
        _e_u = 0
        _e_ux = 0
        _e_uy = 0
        _b = 0

    End Sub
    ''' <summary>
    ''' Critical width b = sqrt(4/π · Acrit), the diameter of a circle with the critical area. Acrit
    ''' comes in mm² and is converted to m² first. Example: Acrit 500 000 mm² → 0.5 m² →
    ''' sqrt(0.6366) ≈ 0.798 m.
    ''' </summary>
    Private Sub Set_b_Values()

        Dim a As Double = Me.position.Geometry.Column.a(Linear.m)
        Dim b As Double = Me.position.Geometry.Column.b(Linear.m)
        Dim acrit As Double

        If _designCodeCalculation IsNot Nothing Then
            acrit = _designCodeCalculation.CalAcrit / 1000 ^ 2
            Me.CriticalWidth = Math.Sqrt(8 / 2 / Math.PI * acrit)
        End If
    End Sub
    ''' <summary>
    ''' Order matters: Clear must run before the centroid and eccentricity steps so stale offsets
    ''' are not reused, and b must exist before the final division.
    ''' </summary>
    Private Sub Calculation()
        Clear()
        Set_b_Values()

        ' ShearEd is stored before the eccentricities divide by _VEd. With a VEd of zero the
        ' eccentricities are set to zero rather than dividing by zero.
        ShearEd = Me.position.Loads.StaticLoad.VEd(Pointload.kN)
        _MEdx = Me.position.Loads.StaticLoad.Mx(PointMoment.kNm)
        _MEdy = Me.position.Loads.StaticLoad.M_Y(PointMoment.kNm)

        Dim eps As Double
        ' With IsMoment set, eccentricities are derived from the moments. Otherwise the model's
        ' stored eccentricities are used and the moments are written back from them.
        If (Me.position.Loads.StaticLoad.IsMoment) Then

            ' Unit cases 1, 5 and 10 keep x0 and y0 at zero from Clear and only announce them. The
            ' other cases shift the centroid of the control perimeter.
            Select Case Me.position.Common.UnitCase
                Case 1, 5, 10
                    Me.OnPropertyChanged("x0")
                    Me.OnPropertyChanged("y0")
                Case Else
                    'Kraftschwerpunkt exzentrisch verschieben, und nachweisen
                    Me.CalculationFollowingPlasticShearStressDistribution()
            End Select
            ' Example: Mx 30 and M_Y 40 kNm give M = 50 kNm. With VEd 500 kN, eux = 40/500 = 0.08
            ' m and euy = 30/500 = 0.06 m, so eu = 0.1 m.
            Me.Moment = Math.Sqrt((Math.Pow(_MEdx, 2) + Math.Pow(_MEdy, 2)))
            If _VEd <> 0 Then
                ' The x eccentricity comes from the moment about y and vice versa, and kNm/kN
                ' gives metres directly.
                Me.EccentricityX = _MEdy / _VEd
                Me.EccentricityY = _MEdx / _VEd
            Else
                Me.EccentricityX = 0
                Me.EccentricityY = 0
            End If
            Me.Eccentricity = Math.Sqrt(Math.Pow(_eux, 2) + Math.Pow(_euy, 2))
            ' _eux and _euy are read back from the fields, which the setters above updated
            ' whenever the change exceeded eps or the value was zero.
            Me.RelativeEccentricityX = _eux - _xs
            Me.RelativeEccentricityY = _euy - _ys
            Me.ResultantEccentricity = Math.Sqrt(Math.Pow(_e_ux, 2) + Math.Pow(_e_uy, 2))
        Else
            Select Case Me.position.Common.UnitCase
                Case 1, 5, 10
                    Me.OnPropertyChanged("x0")
                    Me.OnPropertyChanged("y0")
                Case Else
                    'Last Maßgebend
                    Me.CalculationFollowingPlasticShearStressDistribution()
            End Select
            ' In this branch _eux, _euy and _eu stay at zero from Clear; only the
            ' centroid-relative values are updated.
            Me.RelativeEccentricityX = position.Loads.StaticLoad.eOutOfCenter(Linear.m) - _xs
            Me.RelativeEccentricityY = position.Loads.StaticLoad.eOutOfCenterY(Linear.m) - _ys
            Me.ResultantEccentricity = Math.Sqrt(Math.Pow(_e_ux, 2) + Math.Pow(_e_uy, 2))
            ' The moments are rebuilt as VEd times eccentricity, the inverse of the division in
            ' the moment branch. Mx pairs with the y eccentricity and M_Y with the x eccentricity.
            position.Loads.StaticLoad.Mx(PointMoment.kNm) = _VEd * position.Loads.StaticLoad.eOutOfCenterY(Linear.m)
            position.Loads.StaticLoad.M_Y(PointMoment.kNm) = _VEd * position.Loads.StaticLoad.eOutOfCenter(Linear.m)
        End If
        ' Continuing the example with x0 0.02 m, y0 0 and b 0.8 m: e_u = sqrt(0.06² + 0.06²) ≈
        ' 0.0849 m, and 1/(1 + 0.106) ≈ 0.904 is capped to 0.9. With b still zero and a positive
        ' e_u, the Double division gives infinity and eps becomes 0.
        eps = 1 / (1 + _e_u / _b)
        eps = Math.Min(eps, 0.9)
        Me.Beta = eps
        ' The factor is also stored on the model's static load, in addition to raising
        ' LoadIncrease.
        Me.position.Loads.StaticLoad.LoadIncreasePercent = eps
    End Sub

    ''' <summary>
    ''' Computes the control-perimeter length _u1 and the perimeter centroid offsets from the column
    ''' centre, using the design-code calculation's dimensions in mm. Each offset is the first
    ''' moment of the perimeter segments divided by _u1, minus half the column dimension, and is
    ''' then converted to metres. Nothing is computed when no design-code calculation is available.
    ''' </summary>
    Private Sub CalculationFollowingPlasticShearStressDistribution()

        If _designCodeCalculation IsNot Nothing Then
            _Reporting.WriteLine("")
            _Reporting.WriteLine("--- Loadincrease SIA 262:2013 ---")
            Dim ispunch As Boolean = _designCodeCalculation.IsBladeColumn
            Dim c1x As Double = 0      'Columndimension paralell to u0
            Dim c1y As Double = 0      'Columndimension paralell to u0
            ' Only half of the design-code Dv enters the perimeter formulas.
            Dim dv As Double = 0.5 * _designCodeCalculation.Dv
            Dim a As Double
            Dim b As Double
            Dim a1 As Double
            Dim b1 As Double
            _xs = 0
            _ys = 0
            _W1x = 0
            _W1y = 0
            _kx = 0
            _ky = 0
            Select Case position.Common.UnitCase

                Case 1 'Edgecolumn, Slab edge paralell to a       
                    a = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
                    b = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).b
                    a1 = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a1
                    b1 = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).b1
                Case 2, 3, 4, 9
                    a = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
                    b = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).b
                    a1 = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a1
                    b1 = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).b1
                ' For these cases b is taken equal to a, so the formulas below treat the column as
                ' having equal sides.
                Case 5, 6, 7
                    a = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
                    b = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
                Case 8
                    a = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
                    b = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).a
            End Select
            ' c1x and c1y come from the design-code calculation's c and e dimensions and reduce
            ' the perimeter in the formulas below.
            c1x = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).c
            c1y = DirectCast(_designCodeCalculation, DesignCodeCalculationBase).e
            ' _VEd is assigned directly here, not through ShearEd, so no "Vd" notification is
            ' raised.
            _VEd = Me.position.Loads.StaticLoad.VEd(Pointload.kN)
            _MEdx = Me.position.Loads.StaticLoad.Mx(PointMoment.kNm)
            _MEdy = Me.position.Loads.StaticLoad.M_Y(PointMoment.kNm)
            Select Case position.Common.UnitCase
                Case 1 'Edgecolumn, Slab edge paralell to a 
                    _u1 = 2 * (a1 + b1) + 2 * dv * Math.PI

                Case 2
                    ' Example with b 400, a1 400, dv 100 and c1y 0: _u1 = 800 + 400 + 314.16 =
                    ' 1514.16. The numerator is 160000 + 200000 + 145663.6 = 505663.6, so _ys ≈
                    ' 333.96 − 200 = 133.96 mm, or 0.134 m after the division below.
                    _u1 = 2 * b + a1 + Math.PI * dv + 2 * c1y
                    _ys = (Math.Pow(b, 2) + a1 * (b + dv) + Math.PI * dv * (b + 2 * dv / Math.PI) - Math.Pow(c1y, 2)) / _u1 - b / 2

                Case 3
                    _u1 = 2 * a + b1 + Math.PI * dv + 2 * c1x
                    _xs = (Math.Pow(a, 2) + b1 * (a + dv) + Math.PI * dv * (a + 2 * dv / Math.PI) - Math.Pow(c1x, 2)) / _u1 - a / 2

                Case 4
                    ' Corner case: quarter arcs and both edge distances shift the centroid in x
                    ' and in y.
                    _u1 = a + b + Math.PI / 2 * dv + c1x + c1y
                    _xs = (Math.Pow(a, 2) / 2 + b * (a + dv) + Math.PI / 2 * dv * (a + 2 * dv / Math.PI) - Math.Pow(c1x, 2) / 2 + c1y * (a + dv)) / _u1 - a / 2
                    _ys = ((a + c1x) * (b + dv) + Math.Pow(b, 2) / 2 + Math.PI / 2 * dv * (b + 2 * dv / Math.PI) - Math.Pow(c1y, 2) / 2) / _u1 - b / 2

                Case 5
                    _u1 = (a + 2 * dv) * Math.PI
                Case 6
                    _u1 = Math.PI * (dv + b / 2) + b + 2 * c1y
                    _ys = (Math.PI * (dv + b / 2) * (2 / Math.PI * (dv + b / 2) + b / 2) + Math.Pow(b, 2) / 4 - Math.Pow(c1y, 2)) / _u1 - b / 2

                Case 7
                    _u1 = Math.PI / 2 * (dv + b / 2) + b + c1x + c1y
                    _xs = (Math.PI / 2 * (b / 2 + dv) * (b / 2 + 2 / Math.PI * (dv + b / 2)) + Math.Pow(b, 2) / 8 + (c1y + b / 2) * (b + dv) - Math.Pow(c1x, 2) / 2) / _u1 - b / 2
                    _ys = (Math.PI / 2 * (b / 2 + dv) * (b / 2 + 2 / Math.PI * (dv + b / 2)) + Math.Pow(b, 2) / 8 + (c1x + b / 2) * (b + dv) - Math.Pow(c1y, 2) / 2) / _u1 - b / 2

                Case 8        'Edge Column, Slab Edge ca parallel
                    _u1 = 2 * b + Math.PI / 2 * dv
                    _xs = (Math.Pow(b, 2) / 2 + b * (b + dv) + Math.PI / 2 * dv * (b + 2 * dv / Math.PI)) / _u1 - b / 2
                    ' The perimeter is symmetric in this case, so the y offset equals the x
                    ' offset.
                    _ys = _xs             'x = y
                Case 9        'Edge Column, Slab Edge ca parallel
                    _u1 = 2 * b + a + Math.PI * dv
                    _ys = (Math.Pow(b, 2) + a * (b + dv) + Math.PI * dv * (b + 2 * dv / Math.PI)) / _u1 - b / 2
            End Select

            ' Converts mm to m so the offsets match the eccentricities, which are kept in metres.
            _xs /= 1000
            _ys /= 1000
            Me.OnPropertyChanged("x0")
            Me.OnPropertyChanged("y0")
        End If

    End Sub
    Private Function Getk(ByVal c1 As Double, ByVal c2 As Double) As Double
        If c1 > c2 Then
            Getk = Math.Min(0.6 + (c1 / c2 - 1) * 0.1, 0.8)
        Else
            Getk = Math.Max(0.6 + (c1 / c2 - 1) * 0.3, 0.45)
        End If
    End Function
#End Region
#Region "Override Modelproperty changed"
    ''' <summary>
    ''' The design-code calculation is fetched again only on "IModel" and "Common.DesignCode". All
    ''' other listed changes rerun Calculation with the cached one.
    ''' </summary>
    Protected Overrides Sub ModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IModel"
                Me.position = DirectCast(Me.viewController.Model, SOLRITO.Project.HDBPosition)
                Me._designCodeCalculation = GetDesignCodeCalculation()
                Calculation()
            Case "Common.DesignCode"
                Me._designCodeCalculation = GetDesignCodeCalculation()
                Calculation()
            Case "StaticLoad.Mx", "StaticLoad.My", "StaticLoad.VEd"
                Calculation()
            Case "Column.a", "Column.b", "Column.c", "Column.e"
                Calculation()
            Case "Common.UnitCase"
                Calculation()
            Case "Slab.dm", "Slab.DmY"
                Calculation()
            Case "StaticLoad.IsMoment", "StaticLoad.eOutOfCenter", "StaticLoad.eOutOfCenterY"
                Calculation()
            Case "Column.PenetrationDepth"
                Calculation()
        End Select
    End Sub
#End Region
End Class
