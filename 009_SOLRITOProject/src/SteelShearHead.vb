' Stores the input settings of one steel shear head: its type, a marking, a length c held in a
' Linear quantity, opening flags for each side and inside, a failure reinforcement switch, and a
' group of manual overrides and limit waivers. Setters compare before assigning and, except for
' Marking, raise PropertyChanged with a "SteelShearHead." prefix only on a real change.
' GetXMLValues writes one child element per field, and SetXMLValues reads them back from the same
' parent node. The override group is written and read only while an IPlusService is registered.
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Data
Imports SellaVia.Measurement

<[Serializable]()> Public Class SteelShearHead
    Implements IModel
    Implements IDataXMLValues
    '#############################################################################
#Region "Felder"
    Private _Marking As String = String.Empty
    ''' <summary>
    ''' Starts at the enum's zero value; on load, a missing Type node passes UNICAM as the default.
    ''' </summary>
    Private _Type As SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType = 0
    ''' <summary>
    ''' Linear quantity created at 20 mm, read and written through the unit argument of the default
    ''' property c.
    ''' </summary>
    Private _c As Linear = Linear.Create(20, Linear.mm)
    Private _IsOpeningLeft As Boolean
    Private _IsOpeningRight As Boolean
    Private _IsOpeningTop As Boolean
    Private _IsOpeningBottom As Boolean
    Private _IsOpeningInside As Boolean = False
    Private _IsWithFailureReinforcement As Boolean = True

    ''' <summary>
    ''' The manual pre-factor pair and the five flags below are saved and loaded only while an
    ''' IPlusService is registered; otherwise they keep their in-memory values. The pre-factor
    ''' starts at 3.
    ''' </summary>
    Private _IsPreFactorManually As Boolean = False
    Private _PreFactorManually As Double = 3

    ' additional properties
    Private _IsLimitcPilzIgnored As Boolean = False
    Private _IsMaxHIgnored As Boolean = False
    Private _IsLimitExtentIgnored As Boolean = True
    Private _IsMinColumSizeIgnored As Boolean = False
    Private _IsSharedCriticalSectionAllowed As Boolean = False
#End Region
    '############################################################################################################ 
#Region "Eigenschaften"


    ''' <summary>
    ''' Comparing first keeps repeated equal assignments silent; a change raises
    ''' "SteelShearHead.IsPreFactorManually".
    ''' </summary>
    Public Property IsPreFactorManually As Boolean
        Get
            Return _IsPreFactorManually
        End Get
        Set(value As Boolean)
            If _IsPreFactorManually <> value Then
                _IsPreFactorManually = value
                OnPropertyChanged("IsPreFactorManually")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exact Double comparison: any differing value, even by rounding noise, counts as a change and
    ''' raises the event.
    ''' </summary>
    Public Property PreFactorManually As Double
        Get
            Return _PreFactorManually
        End Get
        Set(value As Double)
            If _PreFactorManually <> value Then
                _PreFactorManually = value
                OnPropertyChanged("PreFactorManually")
            End If
        End Set
    End Property

    Public Property IsLimitcPilzIgnored As Boolean
        Get
            Return _IsLimitcPilzIgnored
        End Get
        Set(value As Boolean)
            If _IsLimitcPilzIgnored <> value Then
                _IsLimitcPilzIgnored = value
                OnPropertyChanged("IsLimitcPilzIgnored")
            End If
        End Set
    End Property

    Public Property IsMaxHIgnored As Boolean
        Get
            Return _IsMaxHIgnored
        End Get
        Set(value As Boolean)
            If _IsMaxHIgnored <> value Then
                _IsMaxHIgnored = value
                OnPropertyChanged("IsMaxHIgnored")
            End If
        End Set
    End Property

    Public Property IsLimitExtentIgnored As Boolean
        Get
            Return _IsLimitExtentIgnored
        End Get
        Set(value As Boolean)
            If _IsLimitExtentIgnored <> value Then
                _IsLimitExtentIgnored = value
                OnPropertyChanged("IsLimitExtentIgnored")
            End If
        End Set
    End Property

    Public Property IsMinColumSizeIgnored As Boolean
        Get
            Return _IsMinColumSizeIgnored
        End Get
        Set(value As Boolean)
            If _IsMinColumSizeIgnored <> value Then
                _IsMinColumSizeIgnored = value
                OnPropertyChanged("IsMinColumSizeIgnored")
            End If
        End Set
    End Property

    Public Property IsSharedCriticalSectionAllowed As Boolean
        Get
            Return _IsSharedCriticalSectionAllowed
        End Get
        Set(value As Boolean)
            If _IsSharedCriticalSectionAllowed <> value Then
                _IsSharedCriticalSectionAllowed = value
                OnPropertyChanged("IsSharedCriticalSectionAllowed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other setters, this one raises no PropertyChanged.
    ''' </summary>
    Public Property Marking As String
        Get
            Return _Marking
        End Get
        Set(ByVal value As String)
            If _Marking <> value Then
                _Marking = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change raises "SteelShearHead.Type".
    ''' </summary>
    Public Property Type As EnumDictionary.ESteelShearHeadType
        Get
            Return _Type
        End Get
        Set(ByVal value As EnumDictionary.ESteelShearHeadType)
            If _Type <> value Then
                _Type = value
                OnPropertyChanged("Type")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default property indexed by unit: head(Linear.mm) reads or writes c in millimetres. The
    ''' comparison runs in the caller's unit, and one notification "SteelShearHead.c" is raised
    ''' whatever unit was used.
    ''' </summary>
    Default Public Property c(ByVal unit As Measurement.MeasurementUnit(Of Linear)) As Double
        Get
            Return _c(unit)
        End Get
        Set(ByVal value As Double)
            If _c(unit) <> value Then
                _c(unit) = value
                OnPropertyChanged("c")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each side opening flag is saved and loaded as its own child element, with False passed as
    ''' the load default.
    ''' </summary>
    Public Property IsOpeningLeft As Boolean
        Get
            Return _IsOpeningLeft
        End Get
        Set(ByVal value As Boolean)
            If _IsOpeningLeft <> value Then
                _IsOpeningLeft = value
                OnPropertyChanged("IsOpeningLeft")
            End If
        End Set
    End Property

    Public Property IsOpeningRight As Boolean
        Get
            Return _IsOpeningRight
        End Get
        Set(ByVal value As Boolean)
            If _IsOpeningRight <> value Then
                _IsOpeningRight = value
                OnPropertyChanged("IsOpeningRight")
            End If
        End Set
    End Property

    Public Property IsOpeningTop As Boolean
        Get
            Return _IsOpeningTop
        End Get
        Set(ByVal value As Boolean)
            If _IsOpeningTop <> value Then
                _IsOpeningTop = value
                OnPropertyChanged("IsOpeningTop")
            End If
        End Set
    End Property

    Public Property IsOpeningBottom As Boolean
        Get
            Return _IsOpeningBottom
        End Get
        Set(ByVal value As Boolean)
            If _IsOpeningBottom <> value Then
                _IsOpeningBottom = value
                OnPropertyChanged("IsOpeningBottom")
            End If
        End Set
    End Property

    Public Property IsOpeningInside As Boolean
        Get
            Return _IsOpeningInside
        End Get
        Set(ByVal value As Boolean)
            If _IsOpeningInside <> value Then
                _IsOpeningInside = value
                OnPropertyChanged("IsOpeningInside")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts True for a new head.
    ''' </summary>
    Public Property IsWithFailureReinforcement As Boolean
        Get
            Return _IsWithFailureReinforcement
        End Get
        Set(ByVal value As Boolean)
            If _IsWithFailureReinforcement <> value Then
                _IsWithFailureReinforcement = value
                OnPropertyChanged("IsWithFailureReinforcement")
            End If
        End Set
    End Property


#End Region

    '############################################################################################################ 
#Region "Interface INotifyPropertyChanged"
    ''' <summary>
    ''' NonSerialized on the event keeps subscribed handlers out of binary serialization of this
    ''' Serializable class.
    ''' </summary>
    <NonSerialized()>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements IModel.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal info As String)
        ' Uses the runtime type name, so a derived class would prefix its own name instead.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub
    ''' <summary>
    ''' Forwards an event raised elsewhere unchanged, keeping the original sender and property name.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub
#End Region
    '############################################################################################################        
#Region "Methoden"
    ''' <summary>
    ''' Builds a run of sibling elements with no wrapper, so the caller must place it inside a
    ''' parent element and later hand that parent to SetXMLValues. Booleans are written by ToString
    ''' as True or False, and the enum by its member name.
    ''' </summary>
    Public Function GetXMLValues() As String Implements Data.IDataXMLValues.GetXMLValues
        Dim xmlstring As String = String.Empty
        xmlstring += SellaVia.XML.ValueString("Marking", _Marking.ToString)
        xmlstring += SellaVia.XML.ValueString("Type", _Type.ToString)
        ' c is always written in millimetres, the same unit SetXMLValues reads it back in.
        xmlstring += SellaVia.XML.ValueString("c", _c(Linear.mm).ToString)
        xmlstring += SellaVia.XML.ValueString("IsOpeningBottom", _IsOpeningBottom.ToString)
        xmlstring += SellaVia.XML.ValueString("IsOpeningLeft", _IsOpeningLeft.ToString)
        xmlstring += SellaVia.XML.ValueString("IsOpeningRight", _IsOpeningRight.ToString)
        xmlstring += SellaVia.XML.ValueString("IsOpeningTop", _IsOpeningTop.ToString)
        xmlstring += SellaVia.XML.ValueString("IsOpeningInside", _IsOpeningInside.ToString)
        xmlstring += SellaVia.XML.ValueString("IsWithFailureReinforcement", _IsWithFailureReinforcement.ToString)

        ' The override group is appended only when an IPlusService is registered. A file saved
        ' without it lacks these nodes, so loading it with the service present reads them using
        ' the defaults passed in SetXMLValues.
        Dim programService As IPlusService = CType(ApplicationServices.GetInstance().GetService(GetType(IPlusService)), IPlusService)
        If programService IsNot Nothing Then

            xmlstring += SellaVia.XML.ValueString("IsPreFactorManually", _IsPreFactorManually.ToString)
            ' Double.ToString formats with the current culture.
            xmlstring += SellaVia.XML.ValueString("PreFactorManually", _PreFactorManually.ToString)
            xmlstring += SellaVia.XML.ValueString("IsLimitcPilzIgnored", _IsLimitcPilzIgnored.ToString)
            xmlstring += SellaVia.XML.ValueString("IsMaxHIgnored", _IsMaxHIgnored.ToString)
            xmlstring += SellaVia.XML.ValueString("IsLimitExtentIgnored", _IsLimitExtentIgnored.ToString)
            xmlstring += SellaVia.XML.ValueString("IsMinColumSizeIgnored", _IsMinColumSizeIgnored.ToString)
            xmlstring += SellaVia.XML.ValueString("IsSharedCriticalSectionAllowed", _IsSharedCriticalSectionAllowed.ToString)
        End If

        Return xmlstring
    End Function

    ''' <summary>
    ''' A Nothing node leaves every field as it is. Otherwise each field is read from the value
    ''' attribute of the child element with the same name.
    ''' </summary>
    Public Sub SetXMLValues(ByVal xmlNode As System.Xml.XmlNode) Implements Data.IDataXMLValues.SetXMLValues
        If xmlNode IsNot Nothing Then
            ' Fields are assigned directly, so loading raises no PropertyChanged even when values
            ' change, and listeners must refresh on their own.
            _Marking = SellaVia.XML.GetAttributes(Of String)(xmlNode.SelectSingleNode("Marking"), "value", "")
            ' The enum is parsed from its member name, with UNICAM as the default argument.
            _Type = SellaVia.XML.ParseEnum(Of EnumDictionary.ESteelShearHeadType)(xmlNode.SelectSingleNode("Type"), "value", EnumDictionary.ESteelShearHeadType.UNICAM)
            ' Read as millimetres, with 20 as the default, matching the field's initial 20 mm.
            _c(Linear.mm) = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("c"), "value", 20)
            _IsOpeningBottom = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsOpeningBottom"), "value", False)
            _IsOpeningLeft = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsOpeningLeft"), "value", False)
            _IsOpeningRight = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsOpeningRight"), "value", False)
            _IsOpeningTop = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsOpeningTop"), "value", False)
            _IsOpeningInside = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsOpeningInside"), "value", False)
            _IsWithFailureReinforcement = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsWithFailureReinforcement"), "value", False)

            ' The service is looked up again here. Without it, the override group keeps its
            ' current values, which for a new head are the field initializers.
            Dim programService As IPlusService = CType(ApplicationServices.GetInstance().GetService(GetType(IPlusService)), IPlusService)
            If programService IsNot Nothing Then
                _IsPreFactorManually = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsPreFactorManually"), "value", False)
                ' 3 is passed as the default, the same as the field's start value.
                _PreFactorManually = SellaVia.XML.GetAttributes(Of Double)(xmlNode.SelectSingleNode("PreFactorManually"), "value", 3)
                _IsLimitcPilzIgnored = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsLimitcPilzIgnored"), "value", False)
                _IsMaxHIgnored = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsMaxHIgnored"), "value", False)
                _IsLimitExtentIgnored = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsLimitExtentIgnored"), "value", False)
                _IsMinColumSizeIgnored = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsMinColumSizeIgnored"), "value", False)
                _IsSharedCriticalSectionAllowed = SellaVia.XML.GetAttributes(Of Boolean)(xmlNode.SelectSingleNode("IsSharedCriticalSectionAllowed"), "value", False)
            End If

        End If
    End Sub

#End Region
End Class
