''' <summary>
''' Computes the minimum bar lengths in x and y, together with their display formula templates.
''' Calculation_Minimum_Bar_Length either uses the inherited rule or switches to the
''' technical-article rule, depending on the booklet flag or the PlusService setting. The article
''' rule first derives one anchorage length from the slab type and from whether reinforcement is
''' needed. It then adds that length to m_A or m_B, once or twice, according to the case number
''' m_Fall.
''' </summary>
<Serializable()>
Public Class ETADCalculation
    Inherits ETACalculation

    Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer:=serviceContainer, calculationKernelService:=calculationKernelService)
    End Sub


    ''' <summary>
    ''' Festlegen der minimalen stababschnittlänge Verankert wird mit langem Stericht
    ''' </summary>
    ''' <remarks>
    ''' Nummerierung der Bemessungsfälle 
    ''' Leonhardt Band 5(Grundbau) 4.Auflage Abbildung 4.36.
    ''' </remarks>
    Protected Overrides Sub Calculation_Minimum_Bar_Length()
        ' Either switch is enough. The Nothing check comes first, so with AndAlso the service
        ' members are never read when PlusService is Nothing.
        If Me.CalculationMinimumBarlengthsAccordingBooklet600 OrElse (Not PlusService Is Nothing AndAlso PlusService.Enabled AndAlso PlusService.MinimumBarlengthAccordingToTechnicalArticle) Then
            Calculation_Minimum_Bar_Length_TechnicalArticle()

        Else
            MyBase.Calculation_Minimum_Bar_Length()
        End If
    End Sub

    ''' <summary>
    ''' For single foundations nothing is set here, so bar lengths and formulas keep their previous
    ''' values.
    ''' </summary>
    Private Sub Calculation_Minimum_Bar_Length_TechnicalArticle()
        If m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation Then

            ' This is the anchorage length per bar end. With reinforcement it is the existing
            ' length plus m_DistanceFactor_ua·m_d plus m_d. Without reinforcement it is 3·m_d,
            ' except bottom plates whose m_ls_Acrit lies within dm + 0.0001, which get 2·m_d.
            ' Example: m_d = 200 on an unreinforced slab gives 600.
            Dim _l_as As Double = 0

            If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
                If IsReinforcementNessessary Then
                    _l_as = m_lsExisting + (m_DistanceFactor_ua * m_d) + m_d
                Else

                    If m_ls_Acrit <= dm + 0.0001 Then
                        _l_as = 2 * m_d
                    Else
                        _l_as = 3 * m_d

                    End If

                End If
            Else
                If IsReinforcementNessessary Then
                    _l_as = m_lsExisting + (m_DistanceFactor_ua * m_d) + m_d
                Else
                    _l_as = 3 * m_d

                End If
            End If

            ' Cases with two free ends add the anchorage twice. One-sided cases add it once plus
            ' the offset m_c for x or m_E for y. Example: case 1 with m_A = 300 and anchorage 600
            ' gives 300 + 2·600 = 1500.
            Select Case m_Fall
                Case 1, 10
                    'ETAK/EDAK
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_x = m_A + (2 * _l_as)
                    m_l_bar_y = m_B + (2 * _l_as)
                Case 2
                    'ETAK/EDAK
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_x = m_A + (2 * _l_as)
                    m_l_bar_y = m_B + _l_as + m_E
                Case 3
                    'ETAR/EDAR
                    m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_x = m_A + _l_as + m_c
                    m_l_bar_y = m_B + (2 * _l_as)
                Case 4
                    'ETAR/EDAR
                    m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_x = m_A + _l_as + m_c
                    m_l_bar_y = m_B + _l_as + m_E
                Case 5
                    'ETAK/EDAK  quadratisch
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_x = m_A + (2 * _l_as)
                    ' In this square case y copies x instead of being built from m_B.
                    m_l_bar_y = m_l_bar_x
                Case 6
                    'ETAK/EDAK  quadratisch
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_x = m_A + (2 * _l_as)
                    m_l_bar_y = m_A + _l_as + m_E
                Case 7
                    'ETAK/EDAK  quadratisch
                    m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                    m_l_bar_x = m_A + _l_as + m_c
                    m_l_bar_y = m_A + _l_as + m_E
                Case 8
                    'ETAR/EDAR  quadratisch
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_x = m_A + _l_as
                    m_l_bar_y = m_A + _l_as
                    ' Cases 8 and 9 also record the bar part beyond the side length, which equals
                    ' one anchorage length.
                    m_l_bar_x_Slablength = m_l_bar_x - m_A
                    m_l_bar_x_Slablength_Formula = "{0} + l</BOT/bd/>"
                Case 9
                    'ETAR/EDAR  quadratisch
                    m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                    m_l_bar_x = m_A + (2 * _l_as)
                    m_l_bar_y = m_B + _l_as
                    m_l_bar_y_Slablength = m_l_bar_y - m_B
                    m_l_bar_y_Slablength_Formula = "{0} + l</BOT/bd/>"

            End Select

            ' This runs after the Select so every case gets the same display form. It changes only
            ' the x and y templates, not the slab-length templates.
            m_l_bar_x_Formula = m_l_bar_x_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")
            m_l_bar_y_Formula = m_l_bar_y_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")
        End If
    End Sub


End Class
