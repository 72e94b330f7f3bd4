Imports System.Globalization
Imports System.IO
Imports SOLRITO.Contracts
Imports ASFrame.Extensions

''' <summary>
''' The exchange with a partner tool that starts the program (EClipse, RIB). Its arguments are, in
''' this order: the folder and the name of the input project file, the folder and the prefix of the
''' output, the culture and the partner tool's version. Load reads the input into the project;
''' Calculation and Print work on the position of the view controller, Print writing its pages as
''' prefix1.emf, prefix2.emf, ...; Save writes the project as prefix.HDB into the output folder.
''' </summary>
<Service>
Public Class MbAECService
    Implements ImbAECService, IRibService

    Private m_services As IApplicationService

    Public ReadOnly Property Culture As CultureInfo = CultureInfo.CurrentCulture Implements ImbAECService.Culture

    Public ReadOnly Property InputPath As String = String.Empty Implements ImbAECService.InputPath

    Public ReadOnly Property InputFilename As String = String.Empty Implements ImbAECService.InputFilename

    Public ReadOnly Property TmpOutputPath As String = String.Empty Implements ImbAECService.TmpOutputPath

    Public ReadOnly Property OutputPrefix As String = String.Empty Implements ImbAECService.OutputPrefix

    Public ReadOnly Property Version As String = String.Empty Implements ImbAECService.Version

    Public ReadOnly Property TmpFileName As String Implements ImbAECService.TmpFileName
        Get
            Return Path.Combine(TmpOutputPath, OutputPrefix & "." & Root.DefaultFileExtension)
        End Get
    End Property

    Public Sub Init(args As String()) Implements ImbAECService.Init, IRibService.Init
        _InputPath = args(0)
        _InputFilename = args(1)
        _TmpOutputPath = args(2)
        _OutputPrefix = args(3)
        _Culture = New CultureInfo(args(4))
        _Version = args(5)
    End Sub

    Public Sub Load() Implements ImbAECService.Load
        Root.Load(Path.Combine(InputPath, InputFilename))
    End Sub

    Public Sub Calculation() Implements ImbAECService.Calculation
        m_services.GetService(Of ICalculationService)().Start()
    End Sub

    Public Sub Print() Implements ImbAECService.Print
        m_services.GetService(Of IPrintingService)().PrintEmf(EPrintSubject.Results, TmpOutputPath, OutputPrefix)
    End Sub

    Public Sub Save() Implements ImbAECService.Save
        Root.Save(TmpFileName)
    End Sub

    Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
        m_services = sender
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Private ReadOnly Property Root As SellaVia.Data.StructureData
        Get
            Return m_services.GetService(Of IDataElementService)().Root
        End Get
    End Property

End Class
