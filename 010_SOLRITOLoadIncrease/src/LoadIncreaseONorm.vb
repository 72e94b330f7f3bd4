' Derives a dimensionless load increase factor beta for a column from the four static-load spans
' and the column dimensions a, b, c and e, with the formula chosen by the position's unit case.
' ModelPropertyChanged caches the model as position on "IModel" and reruns Cal_Value whenever a
' span, column dimension, design code or unit case changes. "IModel" therefore has to arrive
' before the other properties, because Cal_Value reads everything through position. Cal_Value
' floors the result at 1.0 and stores it in m_BETA and the inherited Beta property.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SellaVia.TestWriter.Contracts

<LoadIncreaseProvider("ALL", "ÖNorm97", "OeNormlxly")>
Public Class LoadIncreaseONorm
    Inherits LoadIncreaseBase
    Implements ILoadIncreaseONorm
#Region "Constructor"
    Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
    End Sub
#End Region
#Region "Priave properties"
    ''' <summary>
    ''' All lengths are read in cm, so each formula below is a ratio of like units and the result is
    ''' dimensionless.
    ''' </summary>
    Private Sub Cal_Value()

        Dim beta_x As Double
        Dim beta_x1 As Double
        Dim beta_y As Double
        Dim lxmin As Double
        Dim lxmax As Double
        Dim ck As Double
            Dim lx1 As Double = position.Loads.StaticLoad.lx1(Linear.cm)
            Dim lx2 As Double = position.Loads.StaticLoad.lx2(Linear.cm)
            Dim ly1 As Double = position.Loads.StaticLoad.ly1(Linear.cm)
            Dim ly2 As Double = position.Loads.StaticLoad.ly2(Linear.cm)
            Dim ca As Double = position.Geometry.Column.a(Linear.cm)
            Dim cb As Double = position.Geometry.Column.b(Linear.cm)
            Dim cc As Double = position.Geometry.Column.c(Linear.cm)
            Dim ce As Double = position.Geometry.Column.e(Linear.cm)
            ' lxmin and lxmax are the smallest and largest of all four spans. They are used only
            ' by unit cases 1 and 5.
            lxmin = Math.Min(lx1, lx2)
            lxmin = Math.Min(lxmin, ly1)
            lxmin = Math.Min(lxmin, ly2)
            lxmax = Math.Max(lx1, lx2)
            lxmax = Math.Max(lxmax, ly1)
            lxmax = Math.Max(lxmax, ly2)
            Select Case position.Common.UnitCase
                Case 1, 5
                    ' The second test is the one that decides, since lxmin/lxmax >= 0.7 still
                    ' allows lxmax/lxmin up to about 1.43. Spans 450, 500, 550 and 600 give 0.75
                    ' and 1.33, so beta_x is 1, while a ratio of 0.704 (inverse 1.42) gives 1.15.
                    If ((lxmin / lxmax) >= 0.7 And (lxmax / lxmin) <= 1.4) Then
                        beta_x = 1
                    Else
                        beta_x = 1.15
                    End If
                Case 2
                    ' ck is the largest of lx1, lx2 and ly1; ly2 is not part of this case.
                    ck = Math.Max(lx1, lx2)
                    ck = Math.Max(ck, ly1)
                    ' Example: ck 600, cb 40 and ce 20 give 20 + 20·20/280 = 21.43, divided by 300
                    ' is 0.0714, so beta_x = 1.4 − 0.4·0.0714 ≈ 1.371. With ce 0, beta_x is
                    ' exactly 1.4.
                    beta_x = 1.4 - 0.4 * (ce + (cb / 2.0) * ce / (0.5 * ck - (cb / 2.0))) / (0.5 * ck)
                Case 3                   'R1
                    ck = Math.Max(ly1, ly2)
                    ck = Math.Max(ck, lx2)
                    beta_x = 1.4 - 0.4 * (cc + (ca / 2.0) * cc / (0.5 * ck - (ca / 2.0))) / (0.5 * ck)
            Case 4                  'R2
                    ck = Math.Max(ly1, lx2)
                    ' Both directions are evaluated with the 1.5/0.5 coefficients, and the larger
                    ' of the two is kept.
                    beta_y = 1.5 - 0.5 * (ce + (cb / 2.0) * ce / (0.5 * ck - (cb / 2.0))) / (0.5 * ck)
                    beta_x = 1.5 - 0.5 * (cc + (ca / 2.0) * cc / (0.5 * ck - (ca / 2.0))) / (0.5 * ck)
                    beta_x = Math.Max(beta_y, beta_x)
                Case 6                   'R
                    ck = Math.Max(lx1, lx2)
                    ck = Math.Max(ck, ly1)
                    beta_x = 1.4 - 0.4 * (ce + (ca / 2.0) * ce / (0.5 * ck - (ca / 2.0))) / (0.5 * ck)
                Case 7
                    ck = Math.Max(ly1, lx2)
                    beta_x1 = 1.5 - 0.5 * (ce + (ca / 2.0) * ce / (0.5 * ck - (ca / 2.0))) / (0.5 * ck)
                    beta_y = 1.5 - 0.5 * (cc + (ca / 2.0) * cc / (0.5 * ck - (ca / 2.0))) / (0.5 * ck)
                    beta_x = Math.Max(beta_x1, beta_y)
                Case 8                      'Edge Column, Slab Edge cc parallel
                    beta_x = 1.5
                Case 9                     ' Edge Column, Slab Edge ca parallel
                    beta_x = 1.4
            End Select

            ' A unit case not listed above leaves beta_x at 0, so this Max yields 1.0. It also
            ' lifts any formula result below 1 up to 1.
            m_BETA = Math.Max(beta_x, 1.0)
            Me.Beta = m_BETA
    End Sub
#End Region
#Region "Override Properties Changed"
    Protected Overrides Sub ModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "IModel"
                Me.position = DirectCast(Me.viewController.Model, SOLRITO.Project.HDBPosition)
                Cal_Value()
            Case "Column.a", "Column.b", "Column.c", "Column.e"
                Cal_Value()
            Case "Common.DesignCode", "Common.UnitCase"
                Cal_Value()
            Case "StaticLoad.lx1", "StaticLoad.lx2", "StaticLoad.ly1", "StaticLoad.ly2"
                Cal_Value()
        End Select
    End Sub
#End Region
End Class
