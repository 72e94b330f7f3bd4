' Extends the short FDB printout of SpecificShortPrintingETA_FDBII by adding up to three rows from
' the slab's NOR material options to the material section, and switches off the
' minimum-reinforcement-ratio section.
Imports SOLRITO.Project
Imports SOLRITO.Contracts

''' <summary>
''' Specific printing for ETANOR
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETANOR", False, EPrintingCategory.FDB)>
Public Class SpecificShortPrintingETANOR_FDBII
    Inherits SpecificShortPrintingETA_FDBII

    ''' <summary>
    ''' Prints the material.
    ''' </summary>
    ''' <param name="g">The Graphical Object for printing.</param>
    Protected Overrides Sub PrintMaterial(ByRef g As Graphics)
        MyBase.PrintMaterial(g)

        ' The options are looked up by type, and when the lookup yields Nothing only the base
        ' material text appears.
        Dim _MaterialOptions = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)
        If _MaterialOptions IsNot Nothing Then

            ' Each flag adds its own row independently, so zero to three rows follow the base text
            ' in this fixed order.
            If _MaterialOptions.IsMaximumAggregateSizeD_maxLittle16mm Then
                _PageFrame.OutTextRowf(g, String.Format(My.Resources.InputRessource.MaximumAggregateSizeDMax16Mm, "D</BOT/max/>"))
            End If

            If _MaterialOptions.IsCourseAggregateAmountLittle50Procent Then
                _PageFrame.OutTextRow(g, My.Resources.InputRessource.CourseAggregateAmount50)
            End If

            If _MaterialOptions.IsSoftRockAsCoarseAggregate Then
                _PageFrame.OutTextRow(g, My.Resources.InputRessource.SoftRockAsCoarseAggregate)
            End If

        End If

    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function PrintRoh_LT_MinRoh(
                   ByVal g As Graphics,
                   ByVal results As IReinforcementRatioResult) As Boolean
        ' Returns False, so no minimum-ratio text is printed.
        PrintRoh_LT_MinRoh = False
    End Function

End Class
