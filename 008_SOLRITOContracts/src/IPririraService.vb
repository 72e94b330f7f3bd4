''' <summary>
''' The CAD export of the current position: its CAD data (stud rails, lattice girders, HDB-Z
''' elements as arranged) written into a file.
''' </summary>
Public Interface IPririraService
    Inherits IService

    Sub CADExport(fileName As String)

End Interface
