''' <summary>
''' Registers a report printer with SpecificPrintingFactory: Range orders the candidates (lowest
''' first), GeometryCases and DesignCodes are comma lists or "All" (entries after "\-" are
''' excluded), IsLongPrinting picks long or short printing and PrintingCategory the product.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=False)>
Public Class HdbSpecificPrintingAttribute
    Inherits Attribute

    Public Sub New(range As Integer, geometryCases As String, designCodes As String, isLongPrinting As Boolean, printingCategory As EPrintingCategory)
        Me.Range = range
        Me.GeometryCases = geometryCases
        Me.DesignCodes = designCodes
        Me.IsLongPrinting = isLongPrinting
        Me.PrintingCategory = printingCategory
    End Sub

    Public ReadOnly Property Range As Integer
    Public ReadOnly Property GeometryCases As String
    Public ReadOnly Property DesignCodes As String
    Public ReadOnly Property IsLongPrinting As Boolean
    Public ReadOnly Property PrintingCategory As EPrintingCategory

End Class
