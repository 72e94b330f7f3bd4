Imports SOLRITO.Contracts.Geometry
Imports SellaVia.Common
Imports System.ComponentModel

''' <summary>
''' The expandable converter makes a property grid show this service as a node with members that can
''' be opened, not as one text value.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface ICalculationService
    Inherits IService
    Inherits IServiceProvider
    Inherits IRequesting

#Region "Properties"

    ''' <summary>
    ''' Status also expands in a property grid instead of showing only its type name.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property Status As IStatus
    ReadOnly Property IsBusy As Boolean

    ''' <summary>
    ''' Gets the actual active calculation strategy based on a current context.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property CalculationStrategy As ICalculationStrategy

    ''' <summary>
    ''' Gets the actual active pririra calculation strategy based on a current context.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    ReadOnly Property PririraCalculationStrategy As ICalculationStrategy

#End Region

#Region "Methods"

    Sub Clear()

    ''' <summary>
    ''' Start pairs with the Started event and Clear with Cleared.
    ''' </summary>
    Sub Start()

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised after calculating results.
    ''' </summary>
    Event Calculated(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Started and Cleared use the standard EventHandler signature, the same sender-and-EventArgs
    ''' shape as Calculated.
    ''' </summary>
    Event Started As EventHandler
    Event Cleared As EventHandler

#End Region

End Interface
