' Holds the state that the result page drawing reads: print options, the position, validation and
' variable-name services, the unit format source, and the graphic measurement controller. The
' constructor resolves the services from the container, copies the colour and fax options to the
' base class, and builds the type-specific printer through the factory.
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports ASFrame.Extensions
Imports SellaVia.Measurement

Partial Friend Class PagePrintingResults
    Inherits APrintingSubject


    Private _PrintOptions As IPrintOption
    Private _Pos As HDBPosition

    Private _SpecificPrinting As ISpecificPrinting = Nothing

    Private _TabStop As Integer = 70
    Private _Tabstop2 As Integer = 40

    Private _ValidationService As IValidationService = Nothing
    Private _VarNameService As IVarNameService = Nothing
    Private _locAppMeasureUnit As SOLRITO.Project.AppMeasureUnit


    Private _MeasurementController As SOLRITO.Graphic2D.HDB2DMeasurementController = SOLRITO.Graphic2D.HDB2DMeasurementController.GetInstance()


    Public Sub New(ByVal printer As SellaVia.Print_PHYSICAL, ByVal pageFrame As SellaVia.PageFrame, _
                   ByVal serviceContainer As IApplicationService, ByVal printOptions As IPrintOption)
        MyBase.New(printer, pageFrame, serviceContainer)

        _PrintOptions = printOptions
        _ValidationService = ServiceContainer.GetService(Of IValidationService)
        _VarNameService = ServiceContainer.GetService(Of IVarNameService)
        _locAppMeasureUnit = ServiceContainer.GetService(Of AppMeasureUnit)

        ColorBlackWhite = printOptions.ColorBlackWhite
        OptimizedForFax = printOptions.OptimizedForFax

        Dim pFactory As ISpecificPrintingFactory = New SpecificPrintingFactory
        ' The specific printer is chosen from the print options and the current view model.
        _SpecificPrinting = pFactory.GetSpecificPrinting(_PrintOptions, ServiceContainer.GetService(Of ViewController).Model, ServiceContainer)

        ' The specific printer gets the same page frame, so its text and the drawings here advance
        ' one shared row cursor. It also gets the tab stop and the service container.
        _SpecificPrinting.PageFrame = pageFrame
        _SpecificPrinting.TabStop = _TabStop
        _SpecificPrinting.ServiceContainer = ServiceContainer

    End Sub


End Class
