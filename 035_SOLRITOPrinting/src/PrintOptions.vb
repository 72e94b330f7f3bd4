' Holds the print choices. By default all content sections are on, fax and black-and-white modes
' are off, the date is today and the address code comes from the stored settings. Clone and
' AdjustValues copy every value one by one, including the fields of the read-only
' PrintSideNotation, because that object cannot be replaced. AdjustValues also writes the address
' back to the settings.
Imports SOLRITO.Contracts

Imports SellaVia

''' <summary>
''' Implementation class for printing options.
''' </summary>
Public Class PrintOptions : Implements IPrintOption


    Public Property LongPrinting As Boolean = True Implements IPrintOption.LongPrinting

    Public Property Input As Boolean = True Implements IPrintOption.Input

    Public Property CalculationResults As Boolean = True Implements IPrintOption.CalculationResults

    Public Property Graphic As Boolean = True Implements IPrintOption.Graphic

    Public Property OptimizedForFax As Boolean = False Implements IPrintOption.OptimizedForFax

    Public Property ColorBlackWhite As Boolean = False Implements IPrintOption.ColorBlackWhite

    Public ReadOnly Property PrintSideNotation As IPrintSideNotation = New PrintSideNotation Implements IPrintOption.PrintSideNotation

    ''' <summary>
    ''' Date.Today is taken when the instance is created, not when it is printed.
    ''' </summary>
    Public Property [Date] As Date = Date.Today Implements IPrintOption.[Date]

    ''' <summary>
    ''' The fallback is the culture name from index 3, so "de-CH" gives "CH". The fallback is
    ''' computed even when a setting exists, and a culture name shorter than three characters
    ''' gives an empty fallback.
    ''' </summary>
    Public Property Address As String = Setting.GetValue(Of String)("Culture", "Address", Threading.Thread.CurrentThread.CurrentCulture.Name.Substring(System.Math.Min(3, Threading.Thread.CurrentThread.CurrentCulture.Name.Length))) Implements IPrintOption.Address

    ''' <summary>
    ''' A new PrintOptions builds its own PrintSideNotation, so copying its five values keeps the
    ''' clone independent of this notation object. Creating the clone also reads the Address setting
    ''' once before that value is overwritten.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim result = New PrintOptions With {
            .LongPrinting = Me.LongPrinting,
            .Input = Me.Input,
            .CalculationResults = Me.CalculationResults,
            .Graphic = Me.Graphic,
            .OptimizedForFax = Me.OptimizedForFax,
            .ColorBlackWhite = Me.ColorBlackWhite
        }
        result.PrintSideNotation.Enabled = Me.PrintSideNotation.Enabled
        result.PrintSideNotation.SidePreFix = Me.PrintSideNotation.SidePreFix
        result.PrintSideNotation.SideStartNumber = Me.PrintSideNotation.SideStartNumber
        result.PrintSideNotation.SideSuffix = Me.PrintSideNotation.SideSuffix
        result.PrintSideNotation.Separator = Me.PrintSideNotation.Separator
        result.[Date] = Me.[Date]
        result.Address = Me.Address
        Return result
    End Function

    ''' <summary>
    ''' Only Address is persisted; the other values stay in memory.
    ''' </summary>
    Public Sub AdjustValues(values As IPrintOption) Implements IPrintOption.AdjustValues
        With Me
            .LongPrinting = values.LongPrinting
            .Input = values.Input
            .CalculationResults = values.CalculationResults
            .Graphic = values.Graphic
            .OptimizedForFax = values.OptimizedForFax
            .ColorBlackWhite = values.ColorBlackWhite
            .PrintSideNotation.Enabled = values.PrintSideNotation.Enabled
            .PrintSideNotation.SidePreFix = values.PrintSideNotation.SidePreFix
            .PrintSideNotation.SideStartNumber = values.PrintSideNotation.SideStartNumber
            .PrintSideNotation.SideSuffix = values.PrintSideNotation.SideSuffix
            .PrintSideNotation.Separator = values.PrintSideNotation.Separator
            .[Date] = values.[Date]
            .Address = values.Address
            ' The setting is written after the property is set, so the next new PrintOptions
            ' starts with this address.
            Setting.SetValue("Culture", "Address", .Address)
        End With
    End Sub

End Class
