Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The units the program shows its values in, and their number format. A new unit raises
''' PropertyChanged with the property's name.
''' </summary>
<Service>
Public Class AppMeasureUnit
    Implements IMeasurementService

    ''' <summary>
    ''' Defaults until a setter changes them: general lengths in cm, slab lengths in mm. Both are
    ''' Linear units, so a caller must pick the one that fits the value it shows.
    ''' </summary>
    Private m_mainLinear As MeasurementUnit(Of Linear) = Linear.cm
    Private m_slabLinear As MeasurementUnit(Of Linear) = Linear.mm
    Private m_lineload As MeasurementUnit(Of Lineload) = Lineload.kN_m
    ''' <summary>
    ''' Line moments default to Nmm/mm, which no branch of Format names, so they are shown with up
    ''' to two decimals.
    ''' </summary>
    Private m_lineMoment As MeasurementUnit(Of LineMoment) = LineMoment.Nmm_mm
    Private m_distributedload As MeasurementUnit(Of Distributedload) = Distributedload.kN_m2
    ''' <summary>
    ''' Material strengths have their own Distributedload unit, N/mm², apart from the kN/m² of area
    ''' loads, so changing one leaves the other as it is.
    ''' </summary>
    Private m_materialDistributedload As MeasurementUnit(Of Distributedload) = Distributedload.N_mm2
    Private m_pointload As MeasurementUnit(Of Pointload) = Pointload.kN
    Private m_pointmoment As MeasurementUnit(Of PointMoment) = PointMoment.kNm
    ''' <summary>
    ''' Surface has two units as well: reinforcement areas default to cm² and soil-pressure areas to
    ''' m².
    ''' </summary>
    Private m_asSurface As MeasurementUnit(Of Surface) = Surface.cm2
    Private m_soilPressureSurface As MeasurementUnit(Of Surface) = Surface.m2

    ''' <summary>
    ''' Raised only by SetUnit, with the changed property's name, so a listener can reload just that
    ''' unit.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every unit setter goes through SetUnit, so assigning the unit already set raises no event.
    ''' </summary>
    Public Property MainLinearUnit As MeasurementUnit(Of Linear) Implements IMeasurementService.MainLinearUnit
        Get
            Return m_mainLinear
        End Get
        Set(value As MeasurementUnit(Of Linear))
            SetUnit(m_mainLinear, value, NameOf(MainLinearUnit))
        End Set
    End Property

    Public Property SlabLinearUnit As MeasurementUnit(Of Linear) Implements IMeasurementService.SlabLinearUnit
        Get
            Return m_slabLinear
        End Get
        Set(value As MeasurementUnit(Of Linear))
            SetUnit(m_slabLinear, value, NameOf(SlabLinearUnit))
        End Set
    End Property

    Public Property LineloadUnit As MeasurementUnit(Of Lineload) Implements IMeasurementService.LineloadUnit
        Get
            Return m_lineload
        End Get
        Set(value As MeasurementUnit(Of Lineload))
            SetUnit(m_lineload, value, NameOf(LineloadUnit))
        End Set
    End Property

    Public Property LineMomentUnit As MeasurementUnit(Of LineMoment) Implements IMeasurementService.LineMomentUnit
        Get
            Return m_lineMoment
        End Get
        Set(value As MeasurementUnit(Of LineMoment))
            SetUnit(m_lineMoment, value, NameOf(LineMomentUnit))
        End Set
    End Property

    Public Property DistributedloadUnit As MeasurementUnit(Of Distributedload) Implements IMeasurementService.DistributedloadUnit
        Get
            Return m_distributedload
        End Get
        Set(value As MeasurementUnit(Of Distributedload))
            SetUnit(m_distributedload, value, NameOf(DistributedloadUnit))
        End Set
    End Property

    ''' <summary>The unit of material strengths.</summary>
    Public Property MaterialDistributedloadUnit As MeasurementUnit(Of Distributedload) Implements IMeasurementService.MaterialDistributedloadUnit
        Get
            Return m_materialDistributedload
        End Get
        Set(value As MeasurementUnit(Of Distributedload))
            SetUnit(m_materialDistributedload, value, NameOf(MaterialDistributedloadUnit))
        End Set
    End Property

    Public Property PointloadUnit As MeasurementUnit(Of Pointload) Implements IMeasurementService.PointloadUnit
        Get
            Return m_pointload
        End Get
        Set(value As MeasurementUnit(Of Pointload))
            SetUnit(m_pointload, value, NameOf(PointloadUnit))
        End Set
    End Property

    Public Property PointmomentUnit As MeasurementUnit(Of PointMoment) Implements IMeasurementService.PointmomentUnit
        Get
            Return m_pointmoment
        End Get
        Set(value As MeasurementUnit(Of PointMoment))
            SetUnit(m_pointmoment, value, NameOf(PointmomentUnit))
        End Set
    End Property

    ''' <summary>The unit of reinforcement areas (per metre).</summary>
    Public Property AsSurfaceUnit As MeasurementUnit(Of Surface) Implements IMeasurementService.AsSurfaceUnit
        Get
            Return m_asSurface
        End Get
        Set(value As MeasurementUnit(Of Surface))
            SetUnit(m_asSurface, value, NameOf(AsSurfaceUnit))
        End Set
    End Property

    Public Property SoilPressureSurfaceUnit As MeasurementUnit(Of Surface) Implements IMeasurementService.SoilPressureSurfaceUnit
        Get
            Return m_soilPressureSurface
        End Get
        Set(value As MeasurementUnit(Of Surface))
            SetUnit(m_soilPressureSurface, value, NameOf(SoilPressureSurfaceUnit))
        End Set
    End Property

    ''' <summary>
    ''' The number format of a value in the unit, as the program writes it: lengths in mm without,
    ''' in cm with one and in m with two decimals (the 2D view's own default), mm² without
    ''' decimals, kN with one, kN/m and kN/m² with up to one and N/mm² with two decimals (the
    ''' printouts); any other unit with up to two decimals.
    ''' </summary>
    Public Function Format(unit As MeasurementUnit) As String Implements IMeasurementService.Format
        ' Units are matched by reference (Is) against the library's shared unit instances, and
        ' each unit named here appears in one branch only. Example: Linear.mm gives "0", so 12.6
        ' shows as 13.
        If unit Is Linear.mm OrElse unit Is Surface.mm2 Then Return "0"
        ' Example: Linear.cm gives "0.0", so 12.345 cm shows as 12.3 and 12 as 12.0.
        If unit Is Linear.cm OrElse unit Is Pointload.kN Then Return "0.0"
        ' Two fixed decimals: an N/mm² strength of 1.5 shows as 1.50.
        If unit Is Linear.m OrElse unit Is Distributedload.N_mm2 Then Return "0.00"
        ' The # drops a zero decimal: 5 kN/m shows as 5 and 5.26 as 5.3.
        If unit Is Lineload.kN_m OrElse unit Is Distributedload.kN_m2 Then Return "0.#"
        ' Fallback for every other unit, among them the defaults Nmm/mm, kNm, cm² and m²: 3.456
        ' shows as 3.46 and 3 as 3.
        Return "0.##"
    End Function

    ''' <summary>
    ''' Generic so each unit field of any measurement type shares one setter; the field is passed
    ''' ByRef so the new unit lands in the caller's field.
    ''' </summary>
    Private Sub SetUnit(Of T)(ByRef field As T, value As T, name As String)
        ' Object.Equals also treats two Nothing values as equal, so clearing an already empty unit
        ' raises nothing.
        If Object.Equals(field, value) Then Return
        ' The field is written before the event, so a handler that reads the property sees the new
        ' unit.
        field = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>
    ''' Left empty: the class takes nothing from the other services once loading ends.
    ''' </summary>
    Private Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
    End Sub

    ''' <summary>
    ''' Nothing to release; the class holds only unit references and its event.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
