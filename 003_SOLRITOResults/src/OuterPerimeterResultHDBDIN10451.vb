' Keeps a unit-aware copy of an outer-perimeter result: the available and required lengths Ls and
' u, the acting and resisting line loads VEdM and VRdCtM, and the perimeter type. The constructor
' reads the numbers from a source result once. It treats every length as millimetres and both
' loads as kN/m, and stores each as a measurement. The getters convert on every read into the
' linear or line-load unit MeasurementService names at that moment, so callers see current display
' units while the stored values stay fixed.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Measurement

<Serializable()>
Public NotInheritable Class OuterPerimeterResultHDBDIN10451
    Inherits CalculationResultBase
    Implements Calculation.Perimeter.IOuterPerimeterResultHDBDIN10451(Of EnumDictionary.PerimeterType)

#Region "Fields"

    Private m_lsAvailable As Linear = Nothing
    Private m_lsReq As Linear = Nothing
    Private m_uAvailable As Linear = Nothing
    Private m_uReq As Linear = Nothing
    Private m_vEdM As Lineload = Nothing
    Private m_vRdCtM As Lineload = Nothing
    Private m_perimeterType As EnumDictionary.PerimeterType = Nothing


#End Region

#Region "Constructor"

    ''' <summary>
    ''' perimeter is passed ByRef but is only read. No unit is taken from it, so the source must
    ''' report lengths in millimetres and line loads in kN/m.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As Calculation.Perimeter.IOuterPerimeterResultHDBDIN10451(Of EnumDictionary.PerimeterType))
        MyBase.New(serviceContainer)
        ' A null source is rejected before any field is set.
        If perimeter Is Nothing Then
            Throw New ArgumentNullException(NameOf(perimeter))
        End If
        ' Worked example: a source LsAvailable of 250 is stored as 250 mm; if MainLinearUnit is
        ' centimetres, the LsAvailable getter returns 25.
        m_lsAvailable = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.LsAvailable, Linear.mm)
        m_lsReq = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.LsReq, Linear.mm)
        m_uAvailable = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.UAvailable, Linear.mm)
        m_uReq = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.UReq, Linear.mm)
        ' Loads follow the same pattern: a source VEdM of 120 is stored as 120 kN/m and read back
        ' converted into LineloadUnit.
        m_vEdM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(perimeter.VEdM, Lineload.kN_m)
        m_vRdCtM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(perimeter.VRdCtM, Lineload.kN_m)
        ' The perimeter type has no unit and is copied unchanged.
        m_perimeterType = perimeter.PerimeterType
    End Sub

#End Region

#Region "Implementation of IOuterPerimeterResultBase"

    Public ReadOnly Property LsAvailable As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.LsAvailable
        Get
            ' All four length getters use MainLinearUnit, so changing that unit changes what they
            ' report without rebuilding the object.
            Return m_lsAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property LsReq As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.LsReq
        Get
            Return m_lsReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property UAvailable As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.UAvailable
        Get
            Return m_uAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property UReq As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.UReq
        Get
            Return m_uReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property VEdM As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.VEdM
        Get
            ' Both load getters convert into LineloadUnit, not into the linear unit used for the
            ' lengths above.
            Return m_vEdM.Value(MeasurementService.LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdCtM As Double Implements Calculation.Perimeter.IOuterPerimeterResultBase.VRdCtM
        Get
            Return m_vRdCtM.Value(MeasurementService.LineloadUnit)
        End Get
    End Property

#End Region

#Region "Implementation of IOuterPerimeterResult"

    Public ReadOnly Property PerimeterType As EnumDictionary.PerimeterType Implements Calculation.Perimeter.IOuterPerimeterResultHDBDIN10451(Of EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

#End Region

End Class
