' An anchor configuration with three linear measurement properties, combinable input options, an
' alignment and a maximum count. It inherits INotifyPropertyChanged and IDataXMLValues and
' declares a typed Equals overload beside Object.Equals.
Namespace HDBS
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IAnchorConfig

    Inherits System.ComponentModel.INotifyPropertyChanged, SellaVia.Data.IDataXMLValues

    ReadOnly Property Da As IMeasurementProperty(Of SellaVia.Measurement.Linear)
    ReadOnly Property Sa As IMeasurementProperty(Of SellaVia.Measurement.Linear)
    ReadOnly Property Sb As IMeasurementProperty(Of SellaVia.Measurement.Linear)

    ''' <summary>
    ''' This is a Flags value, so test options with And rather than equality, for example
    ''' (InputOptions And EAnchorInputOption.AutoB) &lt;&gt; 0.
    ''' </summary>
    Property InputOptions As EAnchorInputOption


    Property Alignment As EAnchorAlignment


    Property MaxAnchorCount As Integer 


#Region "Comparison"

    Overloads Function Equals(ByVal anchorConfig As IAnchorConfig) As Boolean

#End Region

End Interface


End Namespace
