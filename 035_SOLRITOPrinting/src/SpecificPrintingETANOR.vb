' Extends the ETA printout: after the base material block it adds up to three option lines from
' the slab's NORMaterialOptions, and replaces the reinforcement-ratio check with the NA9_3_1_1
' variant.
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results

<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETANOR", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingETANOR
    Inherits SpecificPrintingETA

    Public Sub New()
    End Sub

    Protected Overrides Sub PrintMaterial(ByRef g As Graphics)
        MyBase.PrintMaterial(g)
        ' When the slab carries no NORMaterialOptions this yields Nothing, so only the base
        ' material text is printed.
        Dim materialOptions As NORMaterialOptions = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)()

        If materialOptions IsNot Nothing Then
            If materialOptions.IsMaximumAggregateSizeD_maxLittle16mm Then
                ' The string argument fills the resource's format placeholder; the other two lines
                ' print their resources unchanged.
                _PageFrame.OutTextRowf(g, String.Format(My.Resources.InputRessource.MaximumAggregateSizeDMax16Mm, "D</BOT/max/>"))
            End If
            If materialOptions.IsCourseAggregateAmountLittle50Procent Then
                _PageFrame.OutTextRow(g, My.Resources.InputRessource.CourseAggregateAmount50)
            End If
            If materialOptions.IsSoftRockAsCoarseAggregate Then
                _PageFrame.OutTextRow(g, My.Resources.InputRessource.SoftRockAsCoarseAggregate)
            End If
        End If
    End Sub

    Protected Overrides Function PrintRoh_LT_MinRoh(g As System.Drawing.Graphics, results As SOLRITO.Contracts.IReinforcementRatioResult) As Boolean
        ' Returns exactly what the NA9_3_1_1 check reports; the base class version is never
        ' called.
        If PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
