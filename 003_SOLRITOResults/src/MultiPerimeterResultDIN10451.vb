Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement

''' <summary>
''' One perimeter of a DIN 1045-1 multi-perimeter design, copied from the kernel when built. The
''' kernel gives lengths in mm, line loads in kN/m and the reinforcement area in mm²; the getters
''' convert them to the user's units. BetaRed and IsMinAsw are returned as given.
''' </summary>
<Serializable>
Public NotInheritable Class MultiPerimeterResultDIN10451
    Inherits CalculationResultBase
    Implements IMultiPerimeterResultDIN10451

    ''' <summary>
    ''' Quantities are kept with their units attached, so a change of the service's units changes
    ''' what the getters return without rebuilding the object.
    ''' </summary>
    Private m_lsReq As Linear
    Private m_u As Linear
    Private m_vEd As Lineload
    Private m_asw As Surface
    Private m_vEda As Lineload
    Private m_vRdCtA As Lineload
    Private m_isMinAsw As Boolean
    Private m_betaRed As Double

    ''' <summary>
    ''' Copies the perimeter at once and keeps no reference to it; perimeter must not be Nothing.
    ''' Its values are taken to be in mm, kN/m and mm², whatever object supplies them.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, perimeter As IMultiPerimeterResultDIN10451)
        MyBase.New(serviceContainer)

        m_lsReq = Linear.Create(perimeter.LsReq, Linear.mm)
        m_u = Linear.Create(perimeter.U, Linear.mm)
        ' Example: a VEd of 350 kN/m reads back as 350 when kN/m is the line load unit. VEd, VEda
        ' and VRdCtA all share LineloadUnit.
        m_vEd = Lineload.Create(perimeter.VEd, Lineload.kN_m)
        ' Converted with AsSurfaceUnit; with cm² as that unit, 1130 mm² reads back as 11.3.
        m_asw = Surface.Create(perimeter.Asw, Surface.mm2)
        m_vEda = Lineload.Create(perimeter.VEda, Lineload.kN_m)
        m_vRdCtA = Lineload.Create(perimeter.VRdCtA, Lineload.kN_m)
        m_isMinAsw = perimeter.IsMinAsw
        m_betaRed = perimeter.BetaRed
    End Sub

    ''' <summary>
    ''' LsReq and U both use MainLinearUnit; for example, U = 1500 mm reads back as 1.5 with metres.
    ''' </summary>
    Public ReadOnly Property LsReq As Double Implements IMultiPerimeterResultDIN10451.LsReq
        Get
            Return m_lsReq.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property U As Double Implements IMultiPerimeterResultDIN10451.U
        Get
            Return m_u.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property VEd As Double Implements IMultiPerimeterResultDIN10451.VEd
        Get
            Return m_vEd.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property Asw As Double Implements IMultiPerimeterResultDIN10451.Asw
        Get
            Return m_asw.Value(AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property VEda As Double Implements IMultiPerimeterResultDIN10451.VEda
        Get
            Return m_vEda.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdCtA As Double Implements IMultiPerimeterResultDIN10451.VRdCtA
        Get
            Return m_vRdCtA.Value(LineloadUnit)
        End Get
    End Property

    Public ReadOnly Property IsMinAsw As Boolean Implements IMultiPerimeterResultDIN10451.IsMinAsw
        Get
            Return m_isMinAsw
        End Get
    End Property

    Public ReadOnly Property BetaRed As Double Implements IMultiPerimeterResultDIN10451.BetaRed
        Get
            Return m_betaRed
        End Get
    End Property

End Class
