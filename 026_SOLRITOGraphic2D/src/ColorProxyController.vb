Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts

''' <summary>
''' The colours of the 2D drawing, read from the 2D options of the options service in the given
''' container. A changed colour option is reported under the colour's name here (bindings follow
''' it) and redraws the viewport handed to the controller. HDB-Z rings alternate between the
''' stud rail bar colour (HdbZColor1) and the stud rail anchor colour (HdbZColor2).
''' It serves the HDB-Z and the lattice girder graphics.
''' </summary>
Public Class ColorProxyController
    Implements HdbZ.Graphic2D.IColorProxyController
    Implements Pririra.Graphic2D.IColorProxyController
    Implements INotifyPropertyChanged

    Private ReadOnly m_options As IOptions2D

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(ByVal serviceProvider As IServiceProvider)
        m_options = serviceProvider.ThrowIfNull("serviceProvider").GetService(Of IOptionsService)().Options2D
        Follow(m_options.SlabColorOption, "SlabColor")
        Follow(m_options.ColumnColorOption, "ColumnColor")
        Follow(m_options.StudRailBarColorOption, "StudRailBarColor", "HdbZColor1")
        Follow(m_options.StudRailAnchorColorOption, "StudRailAnchorColor", "HdbZColor2")
        Follow(m_options.SteelShearHeadColorOption, "SteelShearHeadColor")
        Follow(m_options.DimensionLineColorOption, "DimensionLineColor")
        Follow(m_options.BackgroundColorOption, "BackgroundColor")
        Follow(m_options.LatticeGirdersFDBIIColorOption, "LatticeGirdersFDBIIColor")
    End Sub

    Public Property Viewport As vp_Viewport

    Public ReadOnly Property SlabColor As Color
        Get
            Return m_options.SlabColorOption.Value
        End Get
    End Property

    Public ReadOnly Property ColumnColor As Color
        Get
            Return m_options.ColumnColorOption.Value
        End Get
    End Property

    Public ReadOnly Property StudRailBarColor As Color
        Get
            Return m_options.StudRailBarColorOption.Value
        End Get
    End Property

    Public ReadOnly Property StudRailAnchorColor As Color
        Get
            Return m_options.StudRailAnchorColorOption.Value
        End Get
    End Property

    Public ReadOnly Property SteelShearHeadColor As Color
        Get
            Return m_options.SteelShearHeadColorOption.Value
        End Get
    End Property

    Public ReadOnly Property DimensionLineColor As Color Implements HdbZ.Graphic2D.IColorProxyController.DimensionLineColor
        Get
            Return m_options.DimensionLineColorOption.Value
        End Get
    End Property

    Public ReadOnly Property BackgroundColor As Color
        Get
            Return m_options.BackgroundColorOption.Value
        End Get
    End Property

    Public ReadOnly Property HdbZColor1 As Color Implements HdbZ.Graphic2D.IColorProxyController.HdbZColor1
        Get
            Return StudRailBarColor
        End Get
    End Property

    Public ReadOnly Property HdbZColor2 As Color Implements HdbZ.Graphic2D.IColorProxyController.HdbZColor2
        Get
            Return StudRailAnchorColor
        End Get
    End Property

    Public ReadOnly Property LatticeGirdersFDBIIColor As Color Implements Pririra.Graphic2D.IColorProxyController.LatticeGirdersFDBIIColor
        Get
            Return m_options.LatticeGirdersFDBIIColorOption.Value
        End Get
    End Property

    Private Sub Follow(ByVal colorOption As IOption(Of Color), ByVal ParamArray names As String())
        AddHandler colorOption.PropertyChanged,
            Sub(sender As Object, e As PropertyChangedEventArgs)
                For Each name As String In names
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
                Next
                If Viewport IsNot Nothing Then Viewport.Refresh()
            End Sub
    End Sub

End Class
