''' <summary>
''' Main control of a view area, as a WinForms Control or a WPF FrameworkElement.
''' </summary>
Public Interface IViewArea
    ReadOnly Property MainControl As System.Windows.Forms.Control
End Interface

Public Interface IViewAreaWPF
    ReadOnly Property MainControl As System.Windows.FrameworkElement
End Interface
