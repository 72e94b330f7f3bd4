Imports SellaVia.Data
Imports System.ComponentModel

''' <summary>
''' Equals here is an overload on ILoads and does not replace Object.Equals. Compare through an
''' ILoads reference to use it.
''' </summary>
Public Interface ILoads
    Inherits INotifyPropertyChanged
    Inherits IDataXMLValues

    ''' <summary>
    ''' Returns a value indicating whether this loads instance is equal to a specified Loads instance.
    ''' </summary>
    ''' <param name="loads"></param>
    ''' <returns>Returns <c>true</c> if value of the <paramref name="loads" /> parameter equals the value of this instance, otherwise, returns <c>false</c>.</returns>
    Function Equals(ByVal loads As ILoads) As Boolean


End Interface
