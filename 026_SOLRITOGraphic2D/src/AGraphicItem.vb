' Abstract base for viewport graphics whose derived classes supply Init, InitPrinting and Modify.
' The base builds on a binding part picture from a viewport and a service provider.
' setColorsAndBindings clears the existing bindings and looks up a ColorProxyController. When one
' is found, it colors each dimension line in Collection and binds that color one way to the
' controller. firePropertyChangedEvent lets derived classes raise PropertyChanged with this item
' as the sender.
Imports System.ComponentModel
Imports SellaVia.Math
Imports System.Drawing
Imports SellaVia
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions
Imports ASFrame.Bindings
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Linq.Expressions
Imports SOLRITO.Project
Imports SOLRITO.Contracts
Imports Pririra.Contracts

Public MustInherit Class AGraphicItem
    Inherits AbstractBindingPartPicture
    Implements IGraphic
    Implements INotifyPropertyChanged


    Public MustOverride Sub Init(ByRef position As HDBPosition) Implements IGraphic.Init
    Public MustOverride Sub InitPrinting(ByVal specification As String) Implements IGraphic.InitPrinting

    Public MustOverride Sub Modify(ByVal changedProperty As String) Implements IGraphic.Modify

#Region "INotifyPropertyChanged"
    ' Signal-Tag
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) _
             Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

    <Obsolete("Nur bis zur Umstellung von IApplicationService zu IServiceProvider")>
    Public Sub New(ByVal viewport As vp_Viewport, ByVal serviceProvider As IApplicationService)

        ' Chains to the other constructor with a provider built from the legacy service; the color
        ' controller found afterwards, if any, is pointed at this viewport.
        Me.New(viewport, New GraphicProviderFactory().GetGraphicProvider(serviceProvider))
        Dim controller = m_serviceProvider.GetService(Of ColorProxyController)()
        If Not ReferenceEquals(controller, Nothing) Then
            controller.Viewport = viewport
        End If
    End Sub

    Public Sub New(viewport As vp_Viewport, serviceProvider As IServiceProvider)
        MyBase.New(viewport, serviceProvider)

    End Sub

    Protected Sub setColorsAndBindings()

        ' Vorhandene Bindings löschen
        Bindings.Clear()

        ' Without a registered controller the bindings stay cleared and no colors change.
        Dim controller = m_serviceProvider.GetService(Of ColorProxyController)()
        If Not ReferenceEquals(controller, Nothing) Then
            setColorsAndBindings(controller)
        End If
    End Sub

    Protected Overridable Sub setColorsAndBindings(colorController As ColorProxyController)

        ' The parameterless overload only calls this with a non-null controller; overrides or
        ' other callers must do the same.
        colorController.ThrowIfNull("colorController")

        ' Alle Elemente mit der Linienfarbe für Dimensionen einfärben und binden
        For index = 0 To Collection.Count - 1


            Dim element = Collection.Item(index)

            ' IsAssignableFrom also matches subclasses of vp_Dimensional_Line.
            If GetType(vp_Dimensional_Line).IsAssignableFrom(element.GetType) Then

                Dim dimensionLine = DirectCast(element, vp_Dimensional_Line)
                dimensionLine.LineColor = colorController.DimensionLineColor


                ' The color is set once above; this binding keeps each line in step with later
                ' changes to the controller's DimensionLineColor.
                Me.m_bindings.AddOneWay(
                    Function() colorController.DimensionLineColor,
                    Function() dimensionLine.LineColor,
                    Nothing)
            End If

        Next
    End Sub

    Protected Sub firePropertyChangedEvent(args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

End Class
