''' <summary>
''' 3D display options: element colours as in the 2D set but as WPF media colours and without
''' dimension lines. It adds an Integer renderer type and a Boolean flag for asking about Direct3D
''' level 9_3.
''' </summary>
Public Interface IOptions3D
    Inherits IOption

    ''' <summary>
    ''' These are System.Windows.Media.Color values, not the System.Drawing.Color used by
    ''' IOptions2D, so values need converting between the two sets.
    ''' </summary>
    ReadOnly Property SlabColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property ColumnColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property StudRailBarColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property StudRailAnchorColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property SteelShearHeadColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property BackgroundColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property LatticeGirdersFDBIIColorOption As IOption(Of System.Windows.Media.Color)
    ReadOnly Property RendererType As IOption(Of Integer)
    ReadOnly Property AskForDirect3DLevel9_3 As IOption(Of Boolean)

End Interface
