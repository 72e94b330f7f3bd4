' Holds the result of one outer perimeter for SIA 262:2013: available and required lengths ls and
' u, the perimeter length, DvOut, the perimeter type and the required and provided ke factors.
' Lengths arrive as plain doubles in millimetres and are kept as Linear values; every length
' property converts back through the inherited MeasurementService into the main linear unit at
' read time, while the ke factors and the type pass through unchanged.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
Imports SOLRITO.Contracts

Public Class OuterPerimeterResultSIA2622013
    Inherits CalculationResultBase
    Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType)

    Dim m_lsAvailable As Linear = Nothing
    Dim m_lsReq As Linear = Nothing
    Dim m_uAvailable As Linear = Nothing
    Dim m_uReq As Linear = Nothing
    Dim m_vEdM As Lineload = Nothing
    Dim m_vRdCtM As Lineload = Nothing
    Dim m_dvOut As Linear = Nothing
    Dim m_perimeterType As EnumDictionary.PerimeterType = Nothing
    Dim m_perimeterLength As Linear
    Dim m_ke As Double
    Dim m_ke_prov As Double


    ''' <summary>
    ''' The null check runs after the base constructor, so a Nothing perimeter throws
    ''' ArgumentNullException before any value is read from it.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType))
        MyBase.New(serviceContainer)
        If perimeter Is Nothing Then Throw New ArgumentNullException("perimeter")

        ' Each length is wrapped as millimetres; for example an LsReq of 450 is kept as 450 mm and
        ' reads back as 45 if the main linear unit is centimetres.
        m_lsAvailable = Linear.Create(perimeter.LsAvailable, Linear.mm)
        m_lsReq = Linear.Create(perimeter.LsReq, Linear.mm)
        m_uAvailable = Linear.Create(perimeter.UAvailable, Linear.mm)
        m_uReq = Linear.Create(perimeter.UReq, Linear.mm)
        m_perimeterType = perimeter.PerimeterType
        m_perimeterLength = Linear.Create(perimeter.PerimeterLength, Linear.mm)
        m_dvOut = Linear.Create(perimeter.DvOut, Linear.mm)
        ' ke_req is kept in m_ke and ke_prov in m_ke_prov; both are dimensionless doubles and
        ' carry no unit.
        m_ke = perimeter.ke_req
        m_ke_prov = perimeter.ke_prov
    End Sub


#Region "public Properties"
    ''' <summary>
    ''' Converted on each read, so the result follows the user's current main linear unit rather
    ''' than the unit in force at construction time.
    ''' </summary>
    Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).LsAvailable
        Get
            Return m_lsAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).LsReq
        Get
            Return m_lsReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property PerimeterType As EnumDictionary.PerimeterType Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).UAvailable
        Get
            Return m_uAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).UReq
        Get
            Return m_uReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property PerimeterLength As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).PerimeterLength
        Get
            Return m_perimeterLength.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property DvOut As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).DvOut
        Get
            Return m_dvOut.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    ''' <summary>
    ''' Returned exactly as received from the perimeter, without any unit conversion.
    ''' </summary>
    Public ReadOnly Property ke_req As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).ke_req
        Get
            Return m_ke
        End Get
    End Property
    Public ReadOnly Property ke_prov As Double Implements IOuterPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).ke_prov
        Get
            Return m_ke_prov
        End Get
    End Property
#End Region


End Class
