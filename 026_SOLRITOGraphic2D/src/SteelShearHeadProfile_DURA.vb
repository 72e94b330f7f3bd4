' Extends the HSP profile with a u0 length and fills it, together with the inherited section
' values, from calculation results.
Imports SellaVia.Measurement
Imports HDRC = SOLRITO.Contracts

Public Class SteelShearHeadProfile_DURA
    Inherits SteelShearHeadProfile_HSP
    Private _u0 As SellaVia.Measurement.Linear
    Public Sub New(name As String, type As HDRC.EnumDictionary.ESteelShearHeadType, a As Double, e As Double, h As Double, x As Double, b As Double, s As Double)
        MyBase.New(name, type, a, e, h, x, b, s)

    End Sub
    ''' <summary>
    ''' Passes B in millimetres and 0.0 for S to the base, then casts the head with CType, which
    ''' throws InvalidCastException if it does not implement ISSHProperties_DURA.
    ''' </summary>
    Public Sub New(ByVal results As HDRC.Calculation.ISteelShearHeadResults)
        MyBase.New(results.SteelShearHead.Name, results.SteelShearHead.Type, results.SteelShearHead.A.Value(Linear.mm), results.SteelShearHead.E.Value(Linear.mm), results.SteelShearHead.h.Value(Linear.mm), results.SteelShearHead.X.Value(Linear.mm), results.SteelShearHead.B.Value(Linear.mm), 0.0)
        Dim dura As HDRC.ISSHProperties_DURA = CType(results.SteelShearHead, HDRC.ISSHProperties_DURA)
        Me.ProfilType = dura.ProfilType
        Me.b_UNP = dura.b_UNP
        Me.h_UNP = dura.h_UNP
        Me.L_UNP = dura.L_UNP
        Me.t_w = dura.t_w
        Me.h_HT = dura.h_HT
        Me.t_HT = dura.t_HT
        Me._u0 = dura.u0
    End Sub
    Public Property u0 As SellaVia.Measurement.Linear
        Get
            Return _u0
        End Get
        Set(value As SellaVia.Measurement.Linear)
            _u0 = value
        End Set
    End Property

End Class
