' Computes the load-increase factor Beta for a column from its buckling lengths and load
' eccentricity. The abstract base derives lcx, lcy and an effective buckling length from the
' column sides, unit case and design code. It then reads shear and moments from the static load,
' works out the eccentricity and calls the subclass Calculation. Values are held in metres, kN and
' kNm and converted on read, and each protected setter raises a change only when the value moves
' by more than eps. LoadIncreaseVocke supplies the formula and re-runs the whole chain on relevant
' model changes.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports System.ComponentModel


Public MustInherit Class LoadIncreaseVockeBook525Base
    Inherits LoadIncreaseBase
    Implements ILoadIncreaseVocke

#Region "Constructors"
    Public Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub

#End Region

#Region "Properties"
    Protected _bucklingLengthX, _bucklingLengthY, _bucklingLength, _eccentricity, _shearLoad, _moment As Double
    ''' <summary>
    ''' Stored in metres; the unit argument only selects the unit of the returned value, as in the
    ''' other readers below.
    ''' </summary>
    Public ReadOnly Property Eccentricity(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear)) As Double Implements ILoadIncreaseVocke.e
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(Me._eccentricity, Linear.m, unit)
        End Get

    End Property

    Public ReadOnly Property BucklingLength(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear)) As Double Implements SOLRITO.Contracts.ILoadIncreaseVocke.lc
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(Me._bucklingLength, Linear.m, unit)
        End Get
    End Property


    Public ReadOnly Property BucklingLengthX(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear)) As Double Implements SOLRITO.Contracts.ILoadIncreaseVocke.lcx
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(Me._bucklingLengthX, Linear.m, unit)
        End Get
    End Property

    Public ReadOnly Property BucklingLengthY(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear)) As Double Implements SOLRITO.Contracts.ILoadIncreaseVocke.lcy
        Get
            Return MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(Me._bucklingLengthY, Linear.m, unit)
        End Get
    End Property


    Public ReadOnly Property Moment(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.PointMoment)) As Double Implements ILoadIncreaseVocke.M
        Get
            Return MeasurementBase(Of PointMoment, MeasurementUnit(Of PointMoment)).Convert(Me._moment, PointMoment.kNm, unit)
        End Get
    End Property


    Public ReadOnly Property ShearLoad(ByVal unit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Pointload)) As Double Implements SOLRITO.Contracts.ILoadIncreaseVocke.V
        Get
            Return MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Convert(Me._shearLoad, Pointload.kN, unit)
        End Get
    End Property

    Protected WriteOnly Property ShearLoad As Double
        Set(ByVal value As Double)
            ' Changes within eps are ignored, so repeated recalculation with equal results raises
            ' no notification.
            If Math.Abs(_shearLoad - value) > eps Then
                _shearLoad = value
                OnPropertyChanged("V")
            End If
        End Set
    End Property


    Protected WriteOnly Property Moment As Double
        Set(ByVal value As Double)
            If Math.Abs(_moment - value) > eps Then
                _moment = value
                OnPropertyChanged("M")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other setters this one also writes the value back to the model's eOutOfCenter.
    ''' The controller's Enabled flag is cleared around that write and restored to its previous
    ''' value rather than to True; LoadIncreaseVocke recalculates on StaticLoad.eOutOfCenter.
    ''' </summary>
    Protected WriteOnly Property Eccentricity As Double
        Set(ByVal value As Double)
            If Math.Abs(_eccentricity - value) > eps Then
                _eccentricity = value
                Dim tem As Boolean = Me.viewController.Enabled
                viewController.Enabled = False
                position.Loads.StaticLoad.eOutOfCenter(Linear.m) = _eccentricity
                viewController.Enabled = tem
                OnPropertyChanged("e")
            End If
        End Set
    End Property

    Protected WriteOnly Property BucklingLengthX As Double
        Set(ByVal value As Double)
            If Math.Abs(_bucklingLengthX - value) > eps Then
                _bucklingLengthX = value
                OnPropertyChanged("lcx")
            End If
        End Set
    End Property

    Protected WriteOnly Property BucklingLengthY As Double
        Set(ByVal value As Double)
            If Math.Abs(_bucklingLengthY - value) > eps Then
                _bucklingLengthY = value
                OnPropertyChanged("lcy")
            End If
        End Set
    End Property

    Protected WriteOnly Property BucklingLength As Double
        Set(ByVal value As Double)
            If Math.Abs(_bucklingLength - value) > eps Then
                _bucklingLength = value
                OnPropertyChanged("lc")
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    Protected MustOverride Sub Calculation()

    ''' <summary>
    ''' Unit cases 1, 4 and 10 put the longer side in lcx, and 2 and 3 fix the order; these take t
    ''' as the quadratic mean, e.g. a = 0.3, b = 0.4 gives lcx = 0.4, lcy = 0.3, t = √0.125 ≈ 0.354
    ''' m. Cases 5 to 9 take t = lcx. Any other unit case leaves lcx and lcy unchanged and t at 0.
    ''' </summary>
    Protected Sub Set_lc_Values()
        Dim t As Double
        '========== Set lc =================
        Dim lca As Double = position.Geometry.Column.a(Linear.m)
        Dim lcb As Double = position.Geometry.Column.b(Linear.m)
        Select Case position.Common.UnitCase
            Case 2
                Me.BucklingLengthX = lcb
                Me.BucklingLengthY = lca
                t = Math.Sqrt(0.5 * (_bucklingLengthX ^ 2 + _bucklingLengthY ^ 2))
            Case 3
                Me.BucklingLengthX = lca
                Me.BucklingLengthY = lcb
                t = Math.Sqrt(0.5 * (_bucklingLengthX ^ 2 + _bucklingLengthY ^ 2))
            Case 1, 4, 10

                If lca >= lcb Then
                    Me.BucklingLengthX = lca
                    Me.BucklingLengthY = lcb

                Else
                    Me.BucklingLengthX = lcb
                    Me.BucklingLengthY = lca
                End If

                t = Math.Sqrt(0.5 * (_bucklingLengthX ^ 2 + _bucklingLengthY ^ 2))
            Case 5, 6, 7
                Me.BucklingLengthX = lca
                ' Both directions get side a, so lcy equals lcx.
                Me.BucklingLengthY = _bucklingLengthX
                t = _bucklingLengthX
            Case 8
                Me.BucklingLengthX = lca
                Me.BucklingLengthY = lcb
                ' lcx is capped at twice lcy before lcy is set to it: a = 3, b = 1 gives lcx = 2,
                ' lcy = 2, t = 2.
                If _bucklingLengthX > 2 * _bucklingLengthY Then
                    BucklingLengthX = 2 * _bucklingLengthY
                End If
                Me.BucklingLengthY = _bucklingLengthX
                t = _bucklingLengthX
            Case 9
                Me.BucklingLengthX = lca
                Me.BucklingLengthY = lcb
                If _bucklingLengthX > 2 * _bucklingLengthY Then
                    BucklingLengthX = 2 * _bucklingLengthY
                End If

                t = _bucklingLengthX
        End Select
        ' The 0.9 reduction applies to unit cases 5 to 7 for these codes only when this object is
        ' not an ILoadIncreaseBook525, and for SIA codes to cases 6 and 7 regardless.
        Select Case position.Common.DesignCode
            Case "HDB + DIN 1045-1", "PL", "HUN", "CZ", "ESP", "BEL"
                Select Case position.Common.UnitCase
                    Case 5, 6, 7
                        If Not TypeOf Me Is ILoadIncreaseBook525 Then
                            t *= 0.9
                        End If
                End Select
            Case "SIA 262", "SIA 262 03", "SIA 262:2013", "SIA 262:2013 03"
                Select Case position.Common.UnitCase
                    Case 6, 7
                        t *= 0.9
                End Select
        End Select
        BucklingLength = t
    End Sub

    ''' <summary>
    ''' Order matters: lengths and shear are set before the eccentricity is derived from them, and
    ''' Calculation runs last on the updated fields.
    ''' </summary>
    Protected Sub Cal_Value()

        Me.Set_lc_Values()
        '==============================================================
        Dim Mx As Double = position.Loads.StaticLoad.Mx(PointMoment.kNm)
        Dim M_Y As Double = position.Loads.StaticLoad.M_Y(PointMoment.kNm)
        Me.ShearLoad = position.Loads.StaticLoad.VEd(Pointload.kN)

        If position.Loads.StaticLoad.IsMoment = True Then
            ' Eccentricity is the resultant moment over the shear. For example, Mx = 30 and M_Y =
            ' 40 give 50 kNm; with V = 500 kN, e = 0.1 m. With no shear the eccentricity is set to
            ' zero rather than dividing by zero.
            Me.Moment = Math.Sqrt(Mx ^ 2 + M_Y ^ 2)
            If Me._shearLoad <> 0 Then
                Me.Eccentricity = Me._moment / Me._shearLoad
            Else
                Me.Eccentricity = 0
            End If
        Else
            ' Assigns the field directly, so the model value is neither written back nor announced
            ' as a change.
            _eccentricity = position.Loads.StaticLoad.eOutOfCenter(Linear.m)
        End If
        Calculation()
    End Sub

#End Region

#Region "Variables"
#End Region

End Class
<LoadIncreaseProvider("2, 3, 4, 6, 7, 8, 9", "HDB + DIN 1045-1, PL, HUN, CZ, ESP", "HDB_Zulassung")>
Public Class LoadIncreaseVocke
    Inherits LoadIncreaseVockeBook525Base
    Public Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub

    ''' <summary>
    ''' Cases 4, 7 and 8 use b = 1.09 and a = 1; otherwise b = 1.25, and a is 1.1 unless the code is
    ''' one of those listed. The first factor grows with e relative to b·lc and the second with the
    ''' lcx/lcy ratio; with e = 0 both are 1, so Beta is a. The product is clamped to at least 1
    ''' before scaling by a, and a SIA 262 design code stores its reciprocal.
    ''' </summary>
    Protected Overrides Sub Calculation()
        Dim a, b As Double 'Factor
        Select Case position.Common.UnitCase
            Case 4, 7, 8
                b = 1.09
                a = 1.0
            Case Else
                b = 1.25
                Select Case position.Common.DesignCode
                    Case "HDB + DIN 1045-1", "DIN 1045-1", "PL", "HUN", "CZ", "ESP", "BEL"
                        a = 1.0
                    Case Else
                        a = 1.1
                End Select

        End Select
        m_BETA = (1.0 + (_eccentricity / (b * _bucklingLength)) ^ 5) ^ 0.2 * (_bucklingLengthX / _bucklingLengthY) ^ (0.15 * _eccentricity / _bucklingLength)
        If m_BETA < 1.0 Then m_BETA = 1.0
        m_BETA *= a
        If Me.position.Common.DesignCode.Contains("SIA 262") Then
            m_BETA = 1 / m_BETA
        End If

        Beta = m_BETA
    End Sub

    ''' <summary>
    ''' An IModel change swaps in the new position first; the listed load, column and common
    ''' properties recalculate on the current one.
    ''' </summary>
    Protected Overrides Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IModel"
                Me.position = viewController.Model
                Cal_Value()
            Case "StaticLoad.Mx", "StaticLoad.My", "StaticLoad.IsMoment", "StaticLoad.eOutOfCenter", "StaticLoad.VEd", "Column.b", "Column.a", "Common.DesignCode", "Common.UnitCase"
                Cal_Value()
        End Select
    End Sub
#Region "Methods"

#End Region

End Class
