Imports SellaVia.Common
Imports System.ComponentModel

''' <summary>
''' Focus is addressed by object plus property name. GotFocus and LostFocus reuse
''' PropertyChangedEventHandler, so their arguments carry that property name.
''' </summary>
Public Interface IFocusService
    Inherits IService

#Region "Events"

    ''' <summary>
    ''' Event will be raised after getfocus of the specified property and object.
    ''' </summary>
    Event GotFocus As PropertyChangedEventHandler

    ''' <summary>
    ''' Event will be raised when the specified property and object lost the focus.
    ''' </summary>
    Event LostFocus As PropertyChangedEventHandler

#End Region

#Region "Focus Methods"

    ''' <summary>
    ''' Focus on the given object and property.
    ''' </summary>
    ''' <param name="obj">The object.</param>
    ''' <param name="propertyName">The property name.</param>
    ''' <returns>Returns <c>true</c> if the focus was successful.</returns>
    Function Focus(ByVal obj As Object, ByVal propertyName As String) As Boolean

    ''' <summary>
    ''' Dispose the focus on the given object and property.
    ''' </summary>
    ''' <param name="obj">The object.</param>
    ''' <param name="propertyName">The property name.</param>
    ''' <returns>Returns <c>true</c> if the unfocus was successful.</returns>
    Function UnFocus(ByVal obj As Object, ByVal propertyName As String) As Boolean

#End Region

End Interface
