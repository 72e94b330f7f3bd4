' Prints the load block of an HDB report for the ÖNorm97 case. It replaces only the load section
' of SpecificPrintingDefault. PrintLoads writes one PrintLine row per value in a fixed order:
' static point load, dynamic min/max load, static and dynamic load increase factors, soil pressure
' for single foundations only, and then the punching area through PrintPunchingArea. Each value is
' converted to the application's current unit and formatted by locAppMeasureUnit before it is
' printed.
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Globalization
Imports SellaVia.Measurement
Imports System.Drawing
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Printing
Imports SOLRITO.Printing.My.Resources
Imports SellaVia.Contracts.Authentication
Imports SellaVia.Contracts.Log
Imports Pririra.Contracts.Printing
Imports Pririra.Contracts
Imports SOLRITO.Project.DeflectionCalculations
Imports SOLRITO.Project.Punching.Punching_ÖNorm
Imports SOLRITO.Project.Punching
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Project.AllowableStressCalculations

<HdbSpecificPrinting(0, "All", "ÖNorm97", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingOenorm97
    Inherits SpecificPrintingDefault

#Region "Public Constructors"

    Public Sub New()
    End Sub

#End Region ' Public Constructors

#Region "Private Methods"

    ''' <summary>
    ''' Rows appear on the page in the order of these calls, and the punching area is printed after
    ''' all load rows.
    ''' </summary>
    Protected Overrides Sub PrintLoads(ByRef g As Graphics)


        Dim loctext As String = ""
        Dim locvalue As String = ""
        Dim locSym As String = ""

        ' Punktlast'

        locvalue = Pos.Loads.StaticLoad.VEd(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))

        ' The point-load unit symbol set here is reused for the dynamic min/max row, so it is
        ' assigned only once.
        locSym = locAppMeasureUnit.PointloadUnit.Symbol

        PrintLine(g, My.Resources.InputRessource.PiercingLoad, locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index, locvalue, locSym)


        ' dyn Punkt last'
        locvalue = Pos.Loads.DynamicLoad.VEdMin(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit)) & "/" &
            Pos.Loads.DynamicLoad.VEdMax(locAppMeasureUnit.PointloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.PointloadUnit))

        ' Reuses the static VEd label with ",dyn" added to its index and shows both bounds in one
        ' cell, for example "12.0/18.5".
        PrintLine(g, My.Resources.InputRessource.DynLoad & " (Min/Max)", locVarNameService.Items("StaticLoad.VEd").Name, locVarNameService.Items("StaticLoad.VEd").Index & ",dyn",
                 locvalue, locSym)

        'Aufr. fact. f5'
        locvalue = (1 + Pos.Loads.StaticLoad.LoadIncreasePercent / 100.0).ToString("0.00")

        ' Increase factors have no unit, so the symbol is cleared and stays empty for both factor
        ' rows.
        locSym = ""

        ' A percentage of 15 gives 1 + 15/100 = 1.15, printed with two decimals.
        PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Name, locVarNameService.Items("StaticLoad.LoadIncreasePercent").Index, locvalue, locSym)
        locvalue = (1 + Pos.Loads.DynamicLoad.dynLoadIncreasePercent / 100.0).ToString("0.00")
        PrintLine(g, My.Resources.InputRessource.LoadIncrease, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Name, locVarNameService.Items("DynamicLoads.dynLoadIncreasePercent").Index, locvalue, locSym)

        ' Soil pressure is printed only for single foundations with a positive Sigma0, so a zero
        ' value adds no row.
        If Pos.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
            If Not IsNothing(Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit)) Then
                If Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit) > 0 Then
                    locvalue = Pos.Loads.StaticLoad.Sigma0(locAppMeasureUnit.DistributedloadUnit).ToString(locAppMeasureUnit.Format(locAppMeasureUnit.DistributedloadUnit))
                    locSym = locAppMeasureUnit.DistributedloadUnit.Symbol
                    ' Uses a fixed symbol markup and index "0" instead of a variable-name lookup.
                    PrintLine(g, My.Resources.InputRessource.SoilPressure, "</sym/s/>", "0", locvalue, locSym)
                End If
            End If
        End If
        PrintPunchingArea(g)

    End Sub
#End Region ' Private Methods

End Class
