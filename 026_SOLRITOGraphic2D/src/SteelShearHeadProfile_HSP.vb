' Extends SteelShearHeadProfile with HSP-specific data: the Integer-keyed VRds table, a profile
' type and six extra lengths. An instance is built either from explicit millimetre numbers or from
' a calculation result. When built from a result, the result's shear head must also implement
' ISSHProperties_HSP.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

Public Class SteelShearHeadProfile_HSP
    Inherits SteelShearHeadProfile

    ''' <summary>
    ''' Forwards every argument unchanged to the base as millimetre numbers. The HSP-specific
    ''' properties stay unset, and because VRds has a private setter, only the other constructor
    ''' fills it in the shown code.
    ''' </summary>
    Public Sub New(name As String, type As ESteelShearHeadType, a As Double, e As Double, h As Double, x As Double, b As Double, s As Double)
        MyBase.New(name, type, a, e, h, x, b, s)
    End Sub

    ''' <summary>
    ''' Converts each base dimension to millimetres with Value(Linear.mm) before passing it on, so
    ''' the base always receives plain millimetre numbers whatever unit the result stores.
    ''' </summary>
    Public Sub New(results As SOLRITO.Contracts.Calculation.ISteelShearHeadResults)
        MyBase.New(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm), results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), results.SteelShearHead.B.Value(Linear.mm))

        ' CType throws InvalidCastException when the shear head does not implement
        ' ISSHProperties_HSP, so this constructor only accepts HSP results.
        Dim prop As ISSHProperties_HSP = CType(results.SteelShearHead, ISSHProperties_HSP)

        ' Assigns the same dictionary instance that prop.VRds returns, with no copy made here.
        ' Later edits to that dictionary therefore show through this object.
        Me.VRds = prop.VRds
        Me.ProfilType = prop.ProfilType
        Me.b_UNP = prop.b_UNP
        Me.h_UNP = prop.h_UNP
        Me.L_UNP = prop.L_UNP
        Me.t_w = prop.t_w
        Me.h_HT = prop.h_HT
        Me.t_HT = prop.t_HT
    End Sub


    ''' <summary>
    ''' The setter is private, so outside code cannot replace the table. It can still change entries
    ''' through the dictionary the getter returns.
    ''' </summary>
    Private _VRds As Dictionary(Of Integer, Double)
    Public Property VRds As Dictionary(Of Integer, Double)
        Get
            Return _VRds
        End Get
        Private Set
            _VRds = Value
        End Set
    End Property


    Private _ProfilType As ESteelShearHeadProfileType
    Public Property ProfilType As ESteelShearHeadProfileType
        Get
            Return _ProfilType
        End Get
        Set
            _ProfilType = Value
        End Set
    End Property

    Private _b_UNP As Linear
    Public Property b_UNP As Linear
        Get
            Return _b_UNP
        End Get
        Set
            _b_UNP = Value
        End Set
    End Property

    Private _h_UNP As Linear
    Public Property h_UNP As Linear
        Get
            Return _h_UNP
        End Get
        Set
            _h_UNP = Value
        End Set
    End Property

    Private _L_UNP As Linear
    Public Property L_UNP As Linear
        Get
            Return _L_UNP
        End Get
        Set
            _L_UNP = Value
        End Set
    End Property

    Private _t_w As Linear
    Public Property t_w As Linear
        Get
            Return _t_w
        End Get
        Set
            _t_w = Value
        End Set
    End Property

    Private _h_HT As Linear
    Public Property h_HT As Linear
        Get
            Return _h_HT
        End Get
        Set
            _h_HT = Value
        End Set
    End Property

    Private _t_HT As Linear
    Public Property t_HT As Linear
        Get
            Return _t_HT
        End Get
        Set
            _t_HT = Value
        End Set
    End Property
End Class
