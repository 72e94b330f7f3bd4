''' <summary>Exchange with an Allplan model: Load gives the model as project XML.</summary>
Public Interface IAllPlanService
    Inherits IService
    Inherits IRequesting

    ReadOnly Property Save As System.Windows.Input.ICommand
    ReadOnly Property View3D As System.Windows.Input.ICommand

    Function Load(filename As String) As String

End Interface
