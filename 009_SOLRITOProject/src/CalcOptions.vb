Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports SellaVia.Data

''' <summary>
''' An option of a design code's calculation that a load carries (perimeter options, SIA 262
''' spreads, ...).
''' </summary>
Public Interface ICalcOption
    Inherits IDataXMLValues
End Interface

''' <summary>
''' The calculation options of a load. Each is written under its type's name and made again from
''' it when read; changes of an option are passed on as they are raised.
''' </summary>
<Serializable>
Public Class CalcOptions
    Inherits List(Of ICalcOption)
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>The first option of type T; Nothing when the load has none.</summary>
    Public Function GetCalcOption(Of T)() As T
        Return OfType(Of T)().FirstOrDefault()
    End Function

    Public Overloads Sub Add(calcOption As ICalcOption)
        MyBase.Add(calcOption)
        Dim notifying = TryCast(calcOption, INotifyPropertyChanged)
        If notifying IsNot Nothing Then AddHandler notifying.PropertyChanged, AddressOf OnOptionChanged
    End Sub

    Public Function GetXMLValues() As String
        Dim sb As New StringBuilder("<CalcOptions>")
        For Each item As ICalcOption In Me
            sb.AppendFormat("<CalcOption type=""{0}"">", item.GetType().AssemblyQualifiedName).Append(item.GetXMLValues()).Append("</CalcOption>")
        Next
        Return sb.Append("</CalcOptions>").ToString()
    End Function

    ''' <summary>Reads the options from the CalcOptions child; an option of an unknown type is left out.</summary>
    Public Sub SetXMLValues(xmlNode As XmlNode)
        Clear()
        Dim listNode As XmlNode = xmlNode?.SelectSingleNode("CalcOptions")
        If listNode Is Nothing Then Return
        For Each node As XmlNode In listNode.SelectNodes("CalcOption")
            Dim optionType As Type = Type.GetType(If(node.Attributes("type")?.Value, String.Empty), False)
            If optionType Is Nothing OrElse Not GetType(ICalcOption).IsAssignableFrom(optionType) Then Continue For
            Dim item = DirectCast(Activator.CreateInstance(optionType), ICalcOption)
            item.SetXMLValues(node)
            Add(item)
        Next
    End Sub

    Private Sub OnOptionChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

End Class
