Option Explicit On
Option Infer Off
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement

''' <summary>
''' Four extra widths, each read and set through an explicit unit argument. LA to LD share the
''' same description.
''' </summary>
Public Interface ISIA262WithSpreadCalculation
    Inherits ICalcOption

    ''' <summary>
    ''' extended width for SIA262 with spread
    ''' </summary>
    ''' <remarks>Unit Default "mm"</remarks>
    Property LA(ByVal unit As MeasurementUnit(Of Linear)) As Double
    ''' <summary>
    ''' extended width for SIA262 with spread
    ''' </summary>
    ''' <remarks>Unit Default "mm"</remarks>
    Property LB(ByVal unit As MeasurementUnit(Of Linear)) As Double
    ''' <summary>
    ''' extended width for SIA262 with spread
    ''' </summary>
    ''' <remarks>Unit Default "mm"</remarks>
    Property LC(ByVal unit As MeasurementUnit(Of Linear)) As Double
    ''' <summary>
    ''' extended width for SIA262 with spread
    ''' </summary>
    ''' <remarks>Unit Default "mm"</remarks>
    Property LD(ByVal unit As MeasurementUnit(Of Linear)) As Double
    ''' <summary>The column's position for the spread (internal, edge, corner, ...).</summary>
    Property ColumnType As SOLRITO.Contracts.EnumDictionary.ColumnTypeKeSIA

End Interface
