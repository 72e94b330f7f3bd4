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

    ''' <summary>The load option class of a design code; Nothing when the code has none.</summary>
    Public Shared Function GetOptionType(designCode As String) As Type
        Select Case designCode
            Case "EC2D", "EC2FRA", "EC2ITA", "EC2A", "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                Return GetType(EC2CalcOption)
            Case "EC2SWE"
                Return GetType(EC2SWECalcOption)
            Case "HDB + DIN 1045-1", "PL", "HUN", "CZ", "ESP"
                Return GetType(HDBDIN1045_1CalcOption)
            Case "DIN 1045-1"
                Return GetType(DIN1045_1CalcOption)
            Case "SIA 262", "SIA 262 03"
                Return GetType(SIA262CalcOption)
            Case "SIA 262:2013", "SIA 262:2013 03"
                Return GetType(SIA2622013CalcOption)
        End Select
        Return Nothing
    End Function

    ''' <summary>Keeps the options while they fit the design code, else holds the code's option anew.</summary>
    Public Sub FillComponentList(designCode As String)
        Dim optionType As Type = GetOptionType(designCode)
        If Count = 1 AndAlso Me(0).GetType() Is optionType OrElse Count = 0 AndAlso optionType Is Nothing Then Return
        For Each item As INotifyPropertyChanged In OfType(Of INotifyPropertyChanged)()
            RemoveHandler item.PropertyChanged, AddressOf OnOptionChanged
        Next
        Clear()
        If optionType IsNot Nothing Then Add(DirectCast(Activator.CreateInstance(optionType), ICalcOption))
    End Sub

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

    ''' <summary>
    ''' Reads the options from the CalcOptions child; an option of an unknown type is left out.
    ''' Without that child the options of the design code stay.
    ''' </summary>
    Public Sub SetXMLValues(xmlNode As XmlNode)
        Dim listNode As XmlNode = xmlNode?.SelectSingleNode("CalcOptions")
        If listNode Is Nothing Then Return
        Clear()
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
