''' <summary>
''' Common base of line and arc sections, exposing only a read-only length.
''' </summary>
Friend Interface ISection

    ReadOnly Property length As Double

End Interface
