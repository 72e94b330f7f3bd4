''' <summary>
''' Layout options for the utilization progress bar: Single width and height, a 90-degree rotation
''' flag and a WPF Thickness margin.
''' </summary>
Public Interface IOptionsUtilizationProgressBar
    Inherits IOption

    ReadOnly Property WidthOption As IOption(Of Single)
    ReadOnly Property HeightOption As IOption(Of Single)
    ReadOnly Property Rotation90Option As IOption(Of Boolean)
    ReadOnly Property MarginOption As IOption(Of System.Windows.Thickness)

End Interface
