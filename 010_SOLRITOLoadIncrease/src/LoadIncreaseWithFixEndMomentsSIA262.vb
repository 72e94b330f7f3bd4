' Applies beta = 1/(1 + m_E/m_lc), capped at 0.9, from the inherited fields, writing it to Beta
' and to the static load's LoadIncreasePercent. Beta notifies only on a change beyond eps.
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Project

<LoadIncreaseProvider("ALL", "SIA 262, SIA 262 03", "LoadIncreaseWithFixEndMoments")>
Public Class LoadIncreaseWithFixEndMomentsSIA262
    Inherits LoadIncreaseBook525

#Region "Constructor"
    Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub
#End Region
#Region "Protected Members"
    Protected Overrides Sub Calculation()
        ' Example: m_E 0.1 and m_lc 0.5 give 1/1.2 ≈ 0.833, which stays under the 0.9 cap.
        Dim eps As Double = 1 / (1 + Me.m_E / Me.m_lc)
        eps = Math.Min(eps, 0.9)
        Me.Beta = eps
        Me.position.Loads.StaticLoad.LoadIncreasePercent = eps
    End Sub
    Protected Overrides WriteOnly Property Beta As Double
        Set(value As Double)
            If Math.Abs(Me.m_LoadIncrease - value) > Me.eps Then
                Me.m_LoadIncrease = value
                Me.OnPropertyChanged("LoadIncrease")
            End If
        End Set
    End Property
#End Region
End Class
