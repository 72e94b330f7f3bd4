' Abstract base for material options: subclasses supply the XML and dictionary round-trips, and
' this class supplies the PropertyChanged event that HDBMaterialOptions listens to.
Option Strict On
Option Explicit On
Option Infer Off

Imports SellaVia.Common.ProjectBase
Imports SellaVia.Data
Imports SOLRITO.Contracts
Imports SellaVia.Common

<Serializable>
Public MustInherit Class MaterialOptionBase
  Implements IMaterialOption
  Implements SellaVia.Common.IModel

#Region "1. Setup"

#Region "Fields"

#End Region

#Region "Construction and Destruction"

  Protected Sub New()

  End Sub

#End Region

#End Region

#Region "2. Properties"

#Region "Public"

#End Region

#End Region

#Region "3. Methods"

#Region "Public"

  Public MustOverride Function GetXMLValues() As String Implements IDataXMLValues.GetXMLValues

  Public MustOverride Sub SetXMLValues(xmlNode As System.Xml.XmlNode) Implements IDataXMLValues.SetXMLValues

  ''' <summary>
  ''' Implementations write entries keyed by the full type name plus a property name, so several
  ''' options can share one dictionary.
  ''' </summary>
  Public MustOverride Sub getValues(ByRef dictionary As IDictionary)

  Public MustOverride Sub setValues(ByVal dictionary As IDictionary)

#End Region

#Region "Protected"

  ''' <summary>
  ''' Uses the runtime type, so NORMaterialOptions raising "IsSoftRockAsCoarseAggregate" yields
  ''' "NORMaterialOptions.IsSoftRockAsCoarseAggregate".
  ''' </summary>
  Protected Sub OnPropertyChanged(ByVal info As String)
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
  End Sub

  ''' <summary>
  ''' Raises with the caller's sender and args untouched; used to forward a nested object's event.
  ''' </summary>
  Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(sender, e)
  End Sub

#End Region

#End Region

#Region "Events"

  Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements SellaVia.Common.IModel.PropertyChanged

#End Region

End Class
