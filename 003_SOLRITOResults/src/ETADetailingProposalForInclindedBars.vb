' Holds a serializable detailing proposal for inclined bars. Areas and lengths are kept as
' unit-aware Surface and Linear values, and counts as plain integers. The explicit interface
' members return the measures as Doubles, converted through the measurement service given to the
' constructor. They return the counts unchanged.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Project
Imports SellaVia.Measurement

<Serializable>
Public Class ETADetailingProposalForInclindedBars
    Implements IETADetailingProposalForInclindedBars

#Region "private fields"
    ''' <summary>
    ''' Set only in the constructor. Each unit-converting interface getter dereferences it, so a
    ''' Nothing service makes those getters throw NullReferenceException.
    ''' </summary>
    Private m_measurementService As AppMeasureUnit = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' Starts as Surface.Create() so that the interface getter has an object to convert even if
    ''' nothing is assigned.
    ''' </summary>
    Public Property Asw_bu_bars_prov As Surface = Surface.Create()

    ''' <summary>
    ''' Plain integer with no unit; the interface returns it as it is.
    ''' </summary>
    Public Property nsw_bu_total As Integer

    Public Property Diameter As Linear = Linear.Create()

    Public Property nsw_bu_X As Integer

    Public Property nsw_bu_Y As Integer

    Public Property min_D As Linear = Linear.Create()

#End Region

    'Constructor
    Public Sub New(measurementService As AppMeasureUnit)
        Me.m_measurementService = measurementService
    End Sub

    ''' <summary>
    ''' Asw_bu_bars_prov
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_Asw_bu_bars_prov As Double Implements IETADetailingProposalForInclindedBars.Asw_bu_bars_prov
        Get
            ' Class callers get the Surface object itself, while interface callers get a Double in
            ' AsSurfaceUnit.
            Return Asw_bu_bars_prov.Value(m_measurementService.AsSurfaceUnit)
        End Get
    End Property


    ''' <summary>
    ''' nsw_bu_total [-]  
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_total As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_total
        Get
            Return nsw_bu_total
        End Get
    End Property


    ''' <summary>
    ''' Diameter
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_Diameter As Double Implements IETADetailingProposalForInclindedBars.Diameter
        Get
            ' Diameter and min_D both convert with SlabLinearUnit, so they follow the slab length
            ' unit and not another linear unit.
            Return Diameter.Value(m_measurementService.SlabLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' nsw_bu_X [-]  
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_X As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_X
        Get
            Return nsw_bu_X
        End Get
    End Property

    ''' <summary>
    ''' nsw_bu_Y [-]  
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_Y As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_Y
        Get
            Return nsw_bu_Y
        End Get
    End Property

    ''' <summary>
    ''' min_D
    ''' </summary>
    Private ReadOnly Property IETADetailingProposalForInclindedBars_min_D As Double Implements IETADetailingProposalForInclindedBars.min_D
        Get
            ' Uses the same SlabLinearUnit conversion as Diameter, so the two values always come
            ' out in one unit.
            Return min_D.Value(m_measurementService.SlabLinearUnit)
        End Get
    End Property

End Class
