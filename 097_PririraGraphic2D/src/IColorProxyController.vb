''' <summary>
''' Supplies the colour in which lattice girders are drawn.
''' </summary>
Public Interface IColorProxyController
    ReadOnly Property LatticeGirdersFDBIIColor As Color
End Interface
