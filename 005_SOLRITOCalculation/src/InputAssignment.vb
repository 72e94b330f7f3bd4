Imports SOLRITO.Project

Partial Public Class InputAssignment

    ''' <summary>
    ''' Tells the kernel where the load increase factor of the static load comes from: the HDB
    ''' approval or DAfStb booklet 525 for β (inner perimeter) and βred (outer perimeter), as the
    ''' position's HDB + DIN 1045-1 option chooses them. Any other choice, and a design code without
    ''' that option, gives the entered factor without a reduction rule.
    ''' </summary>
    Private Sub SetPerimeterOptions()
        Dim options As HDBDIN1045_1CalcOption = m_Position.Loads.StaticLoad.CalcOptions.GetCalcOption(Of HDBDIN1045_1CalcOption)()

        LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.LEF_Input
        LoadIncreaseFactors.Abmin_ua = eLEF_Abmin_ua.LEF_ua_NONE
        If options Is Nothing Then Exit Sub

        Select Case options.InnerOptions
            Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.HDB_Zulassung
                LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.LEF_Cal_ZUL
            Case HDBDIN1045_1CalcOption.InnerPerimeterOptions.Heft_525
                LoadIncreaseFactors.InputCalculation = eLEF_InputCalculation.LEF_Cal_H525
        End Select

        Select Case options.OuterOptions
            Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.HDB_Zulassung
                LoadIncreaseFactors.Abmin_ua = eLEF_Abmin_ua.LEF_ua_HDB
            Case HDBDIN1045_1CalcOption.OuterPerimeterOptions.Heft_525
                LoadIncreaseFactors.Abmin_ua = eLEF_Abmin_ua.LEF_ua_H525
        End Select
    End Sub

End Class
