Imports System.Globalization

''' <summary>
''' Init, Load, Calculation, Print and Save are separate calls; the contract itself does not
''' enforce their order.
''' </summary>
Public Interface ImbAECService
    Inherits IService

    ReadOnly Property Culture As CultureInfo

    ReadOnly Property TmpFileName As String

    ReadOnly Property TmpOutputPath As String

    ReadOnly Property OutputPrefix As String

    ReadOnly Property InputPath As String

    ReadOnly Property InputFilename As String

    ReadOnly Property Version As String

    Sub Init(args As String())

    Sub Load()

    Sub Calculation()

    Sub Print()

    Sub Save()

End Interface

''' <summary>
''' The start of the program from the partner tool RIB. The one service behind it is also the
''' ImbAECService, which loads, calculates, prints and saves.
''' </summary>
Public Interface IRibService
    Inherits IService

    Sub Init(args As String())

End Interface
