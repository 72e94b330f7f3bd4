Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts

''' <summary>
''' The colours of the 2D drawing, read from the 2D options of the options service in the given
''' container. A changed colour option is reported under the colour's name here (bindings follow
''' it) and redraws the viewport handed to the controller. HDB-Z rings alternate between the
''' stud rail bar colour (HdbZColor1) and the stud rail anchor colour (HdbZColor2).
''' It serves the HDB-Z and the lattice girder graphics. Each graphic provider holds its own
''' controller; the application's container holds one too, for the pictures that look their
''' colours up there.
''' </summary>
<Service>
Public Class ColorProxyController
    Implements HdbZ.Graphic2D.IColorProxyController
    Implements Pririra.Graphic2D.IColorProxyController
    Implements INotifyPropertyChanged
    Implements IService

    Private m_options As IOptions2D

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
    End Sub

    Public Sub New(ByVal serviceProvider As IServiceProvider)
        FollowOptions(serviceProvider.ThrowIfNull("serviceProvider").GetService(Of IOptionsService)())
    End Sub

    Private Sub FollowOptions(ByVal optionsService As IOptionsService)
        m_options = optionsService.Options2D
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

    ''' <summary>The application's controller follows the options of the application's options service.</summary>
    Private Sub OnApplicationServiceLoadFinished(ByVal sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
        Dim optionsService As IOptionsService = sender.GetService(Of IOptionsService)()
        If optionsService IsNot Nothing Then FollowOptions(optionsService)
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
    End Sub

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
