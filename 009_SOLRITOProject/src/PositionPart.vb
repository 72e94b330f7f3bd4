Imports System.ComponentModel
Imports System.Xml
Imports SellaVia.Common
Imports SellaVia.Data
Imports SellaVia.Measurement

''' <summary>
''' Base of the parts of a position: a change raises PropertyChanged named "Part.Property"
''' (e.g. "Slab.dm"), the name the calculation and the rules listen for.
''' </summary>
<Serializable>
Public MustInherit Class PositionPart
    Inherits AMissingPropertyBase
    Implements IModel, IDataXMLValues

    Private ReadOnly m_partName As String

    Protected Sub New(partName As String)
        m_partName = partName
    End Sub

    <NonSerialized>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public MustOverride Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues

    Public MustOverride Sub SetXMLValues(xmlNode As XmlNode) Implements IDataXMLValues.SetXMLValues

    ''' <summary>
    ''' Equal when both write the same XML.
    ''' </summary>
    Public Overloads Function Equals(other As PositionPart) As Boolean
        Return other IsNot Nothing AndAlso other.GetType() Is Me.GetType() AndAlso other.GetXMLValues() = GetXMLValues()
    End Function

    Protected Sub OnPropertyChanged(propertyName As String)
        If m_missingProperties.Contains(propertyName) Then m_missingProperties.Remove(propertyName)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(m_partName & "." & propertyName))
    End Sub

    ''' <summary>
    ''' Passes on the change of an inner model as it is.
    ''' </summary>
    Protected Sub Forward(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    Protected Sub SetValue(Of T)(ByRef field As T, value As T, propertyName As String)
        If Not Object.Equals(field, value) Then
            field = value
            OnPropertyChanged(propertyName)
        End If
    End Sub

    Protected Sub SetValue(Of T As {MeasurementBase(Of T, MeasurementUnit(Of T)), New})(field As T, unit As MeasurementUnit(Of T), value As Double, propertyName As String)
        If Math.Abs(field.Value(unit) - value) > 0.0001 Then
            field.Value(unit) = value
            OnPropertyChanged(propertyName)
        End If
    End Sub

    ''' <summary>
    ''' A measured value whose changes this part raises under its own name.
    ''' </summary>
    Protected Function NewMeasurement(Of T As {MeasurementBase(Of T, MeasurementUnit(Of T)), New})(name As String, value As Double, unit As MeasurementUnit(Of T)) As MeasurementProperty(Of T)
        Dim measurement As New MeasurementProperty(Of T)(name)
        measurement.Value(unit) = value
        AddHandler measurement.PropertyChanged, Sub(sender, e) OnPropertyChanged(e.PropertyName)
        Return measurement
    End Function

    Protected Shared Function ValueString(name As String, value As Object) As String
        Return SellaVia.XML.ValueString(name, Convert.ToString(value))
    End Function

    ''' <summary>
    ''' The value of the child element's value attribute; the current value when it is missing.
    ''' </summary>
    Protected Function ReadValue(Of T)(node As XmlNode, name As String, current As T) As T
        Dim exists As Boolean
        Return GetXMLAttribut(node, name, current, exists)
    End Function

End Class
