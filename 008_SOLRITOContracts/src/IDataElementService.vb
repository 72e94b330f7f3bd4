Imports SellaVia.Common
Imports SellaVia.Data

''' <summary>
''' Editing entry point for the element hierarchy under Root. Selection handling comes in through
''' IDataSelectedElementHandling.
''' </summary>
Public Interface IDataElementService
    Inherits IService
    Inherits IDataSelectedElementHandling

    ''' <summary>
    ''' Replaces the given data element in the actual data element hierarchy.
    ''' </summary>
    ''' <param name="oldElement">The old data element.</param>
    ''' <param name="newElement">The new data element.</param>
    Sub ReplaceDataElement(ByVal oldElement As StructureElement, ByVal newElement As StructureElement)

    ''' <summary>
    ''' Copies the current data element and adds this copy into the actual data element hierarchy.
    ''' </summary>
    Sub CopyDataElement()

#Region "Additional Add-Functions"

    ''' <summary>
    ''' Adds a plan into the data structure.
    ''' </summary>
    ''' <param name="element">The data element that be added.</param>
    Sub Add(ByVal element As StructureElement)

    ''' <summary>
    ''' Adds a plan into the data structure.
    ''' </summary>
    ''' <param name="element">The data element that be added.</param>
    ''' <param name="doSelect">Indicates that the element be selected after adding.</param>
    Sub Add(ByVal element As StructureElement, ByVal doSelect As Boolean)

    ''' <summary>
    ''' Adds a plan into the data structure.
    ''' </summary>
    ''' <param name="element">The data element that be added.</param>
    ''' <param name="doSelect">Indicates that the element be selected after adding.</param>
    ''' <param name="doCalculate">Indicates that the element be calculated after adding.</param>
    Sub Add(ByVal element As StructureElement, ByVal doSelect As Boolean, ByVal doCalculate As Boolean)

#End Region

    ''' <summary>
    ''' Indicates that the given element is part of the current data element.
    ''' </summary>
    ''' <param name="element">The data element.</param>
    Function Contains(ByVal element As DataElement) As Boolean

    ''' <summary>
    ''' Gets the data component element by the given element.
    ''' </summary>
    ''' <param name="element">The given data element.</param>
    ''' <returns>The data component element.</returns>
    Function GetCurrentComponentElement(ByVal element As DataElement) As StructureElement

    ''' <summary>
    ''' Gets the root of data structure.
    ''' </summary>
    ReadOnly Property Root As StructureData

End Interface
