Imports System.Drawing.Printing

''' <summary> A set of adjustable parameters for the printing process </summary>
Public Interface IPrintOption
    Inherits ICloneable

    ''' <summary> Is the Printing long enough to print everything on one page </summary>
    Property LongPrinting() As Boolean
    ''' <summary> Is the Input in the Input tab printed </summary>
    Property Input() As Boolean
    ''' <summary> Are the Results printed or not </summary>
    Property CalculationResults() As Boolean
    ''' <summary> Is the Graphic printed or not  </summary>
    Property Graphic() As Boolean
    ''' <summary> Are the Results optimiert for Fax or not </summary>
    Property OptimizedForFax() As Boolean
    ''' <summary> Register is printed in Black and  White or not </summary>
    Property ColorBlackWhite() As Boolean
    ''' <summary>Side notation options</summary>
    ReadOnly Property PrintSideNotation() As IPrintSideNotation
    ''' <summary> Date for the Total Printing </summary>
    Property [Date]() As Date
    ''' <summary> Address for the Total Printing </summary>
    Property Address() As String

    ''' <summary>
    ''' Takes another IPrintOption. Clone from ICloneable returns Object, so copies need a cast
    ''' back to IPrintOption. Date is bracketed above because it is a VB keyword.
    ''' </summary>
    Sub AdjustValues(values As IPrintOption)

End Interface
