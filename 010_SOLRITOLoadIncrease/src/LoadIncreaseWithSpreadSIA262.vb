' Derives the load-increase ratio for SIA 262 design codes from the four spread lengths of the
' calc option and stores it on the static load as LoadIncreasePercent. Calculation splits the
' column surround into four weighted areas and distributes the shear VEd over pairs of adjacent
' areas. It publishes twice the largest share as VdEx and caps the resulting ratio at 0.9. It
' recalculates when the model, any of the lengths, the column type or VEd changes.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Measurement



<LoadIncreaseProvider("ALL", "SIA 262, SIA 262 03, SIA 262:2013, SIA 262:2013 03", "LoadIncreaseWithSpread, Rows")>
Public Class LoadIncreaseWithSpreadSIA262


    Inherits LoadIncreaseBase
    Implements ILoadIncreaseWithSpreadSIA262


#Region "Constructors"
    Public Sub New(ByVal applicationService As IApplicationService)
        MyBase.New(applicationService)
        CalcOption = position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA262CalcOption)()
    End Sub

#End Region


#Region "Properties"
    Dim CalcOption As ISIA262WithSpreadCalculation

#Region "Interface IBookLoadIncreaseSpread"
    Dim m_VdEx As Pointload = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create()
    Public ReadOnly Property VdEx(ByVal unit As MeasurementUnit(Of Pointload)) As Double Implements ILoadIncreaseWithSpreadSIA262.VdEx
        Get
            Return m_VdEx.Value(unit)
        End Get
    End Property

    Public WriteOnly Property VdEx As Double
        Set(ByVal value As Double)
            If Math.Abs(m_VdEx.Value(Pointload.kN) - value) > 0.0001 Then
                m_VdEx.Value(Pointload.kN) = value
                OnPropertyChanged("VdEx")
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Methods"
    Private Sub Calculation()
        Dim LA As Double = CalcOption.LA(Linear.m)
        Dim LB As Double = CalcOption.LB(Linear.m)
        Dim LC As Double = CalcOption.LC(Linear.m)
        Dim LD As Double = CalcOption.LD(Linear.m)
        ' Any length under 1 mm skips the area split and stores 0.9.
        If LA < 0.001 Or LB < 0.001 Or LC < 0.001 Or LD < 0.001 Then
            Me.position.Loads.StaticLoad.LoadIncreasePercent = 0.9
            Exit Sub
        End If
        'bx,by为0.5或者0.6
        Dim BX As Double = 0.5
        Dim BY As Double = 0.5
        ' BX becomes 0.6 for every column type except the edgewise one; BY does only for the
        ' second flatwise type.
        If CalcOption.ColumnType <> EnumDictionary.ColumnTypeKeSIA.a_a_EdgewiseColumn Then
            BX = 0.6
        End If
        If CalcOption.ColumnType = EnumDictionary.ColumnTypeKeSIA.B_b_FlatwiseColumn2 Then
            BY = 0.6
        End If
        Dim hx As Double = 0.5
        Dim hy As Double = 0.5
        ' Each area pairs two adjacent sides: e.g. all lengths 1 m with BX = 0.6 and BY = 0.5 give
        ' Aa = 0.3, Ab = 0.275, Ac = 0.25, Ad = 0.275, NHase = 1.1.
        Dim Aa As Double = (LD * hy + LB * BY) * LA * BX * 1 / 2
        Dim Ab As Double = (LA * BX + LC * hx) * LB * BY * 1 / 2
        Dim Ac As Double = (LD * hy + LB * BY) * LC * hx * 1 / 2
        Dim Ad As Double = (LA * BX + LC * hx) * LD * hy * 1 / 2
        Dim NHase As Double = Aa + Ab + Ac + Ad
        ' A zero total leaves LoadIncreasePercent and VdEx as they were.
        If NHase < 0.0000001 Then
            Exit Sub
        End If
        Dim Vinf As Double = position.Loads.StaticLoad.VEd(Pointload.kN)


        Dim ExA As Double = (Aa + Ab) / NHase * Vinf
        Dim ExB As Double = (Ab + Ac) / NHase * Vinf
        Dim ExC As Double = (Ac + Ad) / NHase * Vinf
        Dim ExD As Double = (Aa + Ad) / NHase * Vinf

        ' Opposite pairs add up to NHase, so the largest share is at least half of a positive VEd,
        ' making VdEx at least VEd and the ratio at most 1; in the example VdEx = 2·0.575/1.1·VEd.
        Me.VdEx = 2.0 * Math.Max(Math.Max(ExA, ExB), Math.Max(ExC, ExD))

        ' VdEx is read back in kN, the same unit it was written in just above.
        ' The ratio does not depend on the load, so with no load it is taken from the areas.
        Dim BetaEx As Double = NHase / (2.0 * Math.Max(Math.Max(Aa + Ab, Ab + Ac), Math.Max(Ac + Ad, Aa + Ad)))
        If VdEx(Pointload.kN) <> 0 Then
            BetaEx = Vinf / VdEx(Pointload.kN)
        End If
        ' The example ratio 1.1/1.15 ≈ 0.957 is capped to 0.9.
        BetaEx = Math.Min(BetaEx, 0.9)
        position.Loads.StaticLoad.LoadIncreasePercent = BetaEx
    End Sub

    ''' <summary>
    ''' An IModel change reloads both position and the calc option before calculating, since
    ''' Calculation reads both.
    ''' </summary>
    Protected Overrides Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName

            Case "IModel"
                position = viewController.Model
                CalcOption = position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of ISIA262WithSpreadCalculation)()
                Calculation()
            Case "SIA262CalcOption.LA", "SIA262CalcOption.LB", "SIA262CalcOption.LC", "SIA262CalcOption.LD", "StaticLoad.VEd", "SIA262CalcOption.ColumnType"
                Calculation()
            Case "SIA2622013CalcOption.LA", "SIA2622013CalcOption.LB", "SIA2622013CalcOption.LC", "SIA2622013CalcOption.LD", "SIA2622013CalcOption.ColumnType"
                Calculation()
        End Select

    End Sub


#End Region

End Class
