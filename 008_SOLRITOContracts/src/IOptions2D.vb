''' <summary>
''' 2D colour options held as System.Drawing colours. Each entry is its own IOption and can be reset
''' individually. The group is itself an IOption.
''' </summary>
Public Interface IOptions2D
    Inherits IOption

    ReadOnly Property SlabColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property ColumnColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property StudRailBarColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property StudRailAnchorColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property SteelShearHeadColorOption As IOption(Of System.Drawing.Color)
    ''' <summary>
    ''' DimensionLineColorOption exists only in the 2D set; IOptions3D has no counterpart.
    ''' </summary>
    ReadOnly Property DimensionLineColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property BackgroundColorOption As IOption(Of System.Drawing.Color)
    ReadOnly Property LatticeGirdersFDBIIColorOption As IOption(Of System.Drawing.Color)

End Interface
