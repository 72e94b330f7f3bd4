Imports System.Globalization
Imports System.IO

''' <summary>
''' What the start of the program does and where it finds its data. A normal start loads the
''' settings, checks the registration, checks for updates and restores the layout.
''' </summary>
Public NotInheritable Class ProgramProperties

    Private Sub New()
    End Sub

    Public Shared Property StartWithSettings As Boolean = True

    Public Shared Property StartWithSoftReg As Boolean = True

    Public Shared Property StartWithUpdateCheck As Boolean = True

    Public Shared Property StartWithLayout As Boolean = True

    ''' <summary>True: a start on a terminal server behaves like a local one.</summary>
    Public Shared Property StartWithoutRemoteProtocol As Boolean

    ''' <summary>The folder of the program's databases.</summary>
    Public Shared Property DatabaseDirectory As String = String.Empty

    ''' <summary>
    ''' The cultures the user interface is offered in: those with a folder of translated resources
    ''' beside the program.
    ''' </summary>
    Public Shared ReadOnly Property UI_Languages As List(Of String) = Directory.GetDirectories(AppDomain.CurrentDomain.BaseDirectory).
        Select(Function(d) Path.GetFileName(d)).
        Where(Function(n) CultureInfo.GetCultures(CultureTypes.AllCultures).Any(Function(c) c.Name = n AndAlso n.Length > 0)).ToList()

End Class
