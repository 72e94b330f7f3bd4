' Model that implements IModel and IDataXMLValues but carries no data. GetXMLValues returns an
' empty string and SetXMLValues ignores its node, so a round trip stores and restores nothing. One
' OnPropertyChanged helper raises an event named "<runtime type name>.<info>", and the other
' re-raises a child's event unchanged.
Imports System.Xml
Imports SellaVia.Common
Imports SellaVia.Commons
Imports SellaVia.Data

<Serializable()>
Public Class DataBaseClass
    Implements IModel, IDataXMLValues

    Public Sub New()


    End Sub

#Region "IModelChanged"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements IModel.PropertyChanged

    Protected Sub OnPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub

    Protected Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub
#End Region

#Region "Public XML"

    ''' <summary>
    ''' Returns the XML values of this class
    ''' </summary>
    Public Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues
        Return String.Empty
    End Function

    ''' <summary>
    ''' Sets all values based on the Xml Node
    ''' </summary>
    ''' <param name="xmlNode">Xml Node</param>
    Public Sub SetXMLValues(xmlNode As XmlNode) Implements IDataXMLValues.SetXMLValues

    End Sub
#End Region
End Class
