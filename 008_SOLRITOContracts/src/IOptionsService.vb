' Central options service. Each setting is either a typed IOption or a group for 2D, 3D, progress
' bar, calculation or Pririra settings. IOption exposes no setter, so values are written through
' SetValue. ShowDialog presents the options for editing.
Imports System.ComponentModel

Public Interface IOptionsService
    Inherits IService
    Inherits INotifyPropertyChanged

#Region "Properties"

    ReadOnly Property IsSearchForProgramUpdates As IOption(Of Boolean)
    ReadOnly Property AllowDependencySettings As IOption(Of Boolean)
    ReadOnly Property CreatePositions As IOption(Of ECreatePositionsWith)
    ReadOnly Property SetMeasurementsOnDesignCodeChange As IOption(Of Boolean)
    ReadOnly Property ProgramStartType As IOption(Of EnumDictionary.ProgramStartType)
    ReadOnly Property Options3D As IOptions3D
    ReadOnly Property Options2D As IOptions2D
    ReadOnly Property AlternativeDefaultPrinter As IOption(Of String)
    ReadOnly Property OptionsUtilizationProgressBar As IOptionsUtilizationProgressBar
    ReadOnly Property OptionsCalculation As IOptionCalculation
    ReadOnly Property OptionsPririra As IOptionsPririra

#End Region

#Region "Methods"

    Sub ShowDialog()
    ''' <summary>
    ''' T binds the value's type to the option's, so a Boolean option cannot be given a String at
    ''' compile time.
    ''' </summary>
    Sub SetValue(Of T)(ByVal [option] As IOption(Of T), ByVal value As T)

#End Region

    ReadOnly Property PrintexportAllowedWhenHighDPI As IOption(Of Boolean)

End Interface
