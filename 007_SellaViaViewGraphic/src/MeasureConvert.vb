''' <summary>
''' Converts length values between three units, using each unit's enum value as an index into a 3×3
''' factor table where m_CLM(from, to) turns a value in unit "from" into unit "to". ConvL_M_T_BM and
''' ConvL_BM_T_M convert in either direction between the instance's BasisMeasure_L and Measure_L.
''' ConvL takes both units as arguments and applies Free_Scale when the target is e_Scale.
''' </summary>
Public Class MeasureConvert
    Public BasisMeasure_L As vp_Viewport.eLongMeasure
    Public Measure_L As vp_Viewport.eLongMeasure
    Dim m_CLM(2, 2) As Double
    Public Free_Scale As Double = 1
    Public Shared Obj As New MeasureConvert()
    Public Sub New()
        m_CLM(0, 0) = 1
        m_CLM(0, 1) = 0.1
        m_CLM(0, 2) = 0.001
        m_CLM(1, 0) = 10
        m_CLM(1, 1) = 1
        m_CLM(1, 2) = 0.01
        m_CLM(2, 0) = 1000
        m_CLM(2, 1) = 100
        m_CLM(2, 2) = 1

    End Sub
    Public Function ConvL_M_T_BM(ByVal Wert As Double) As Double
        If (BasisMeasure_L <> Measure_L) Then
            ' The input is rounded to three decimals before it is scaled. For example, 1234.5678
            ' from index 0 to index 2 becomes 1234.568 × 0.001 = 1.234568.
            ConvL_M_T_BM = System.Math.Round(Wert * 1000) / 1000 * m_CLM(Measure_L, BasisMeasure_L)
        Else
            ConvL_M_T_BM = System.Math.Round(Wert * 1000) / 1000

        End If


    End Function
    Public Function ConvL_BM_T_M(ByVal Wert As Double) As Double
        If (BasisMeasure_L <> Measure_L) Then
            ConvL_BM_T_M = System.Math.Round(Wert * 1000) / 1000 * m_CLM(BasisMeasure_L, Measure_L)
        Else
            ConvL_BM_T_M = System.Math.Round(Wert * 1000) / 1000

        End If

    End Function
    Public Function ConvL(ByVal Wert As Double, ByVal FromMeasure_L As vp_Viewport.eLongMeasure, ByVal ToMeasure_L As vp_Viewport.eLongMeasure) As Double
        If (ToMeasure_L <> vp_Viewport.eLongMeasure.e_Scale) Then
            If (FromMeasure_L <> ToMeasure_L) Then
                ConvL = System.Math.Round(Wert * 1000) / 1000 * m_CLM(FromMeasure_L, ToMeasure_L)
            Else
                ConvL = System.Math.Round(Wert * 1000) / 1000

            End If
        Else
            ConvL = System.Math.Round(Wert * 1000) / 1000 * Free_Scale

        End If
    End Function


End Class
