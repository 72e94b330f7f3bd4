Imports System.ComponentModel
Imports System.Xml
Imports SellaVia.Measurement

''' <summary>
''' The calculation options of a position that belong to its design code: Current is the option
''' class of the current design code (ETAOption for the ETA codes, SIA262_2013Option for SIA
''' 262:2013), Nothing for a code without one. A new Current is raised by the position as
''' "Options.Current" after the design code change, its changes as "Options.Current.Name".
''' </summary>
<Serializable>
Public Class PositionOptions
    Inherits PositionPart

    Private m_current As PositionPart

    Public Sub New()
        MyBase.New("Options")
    End Sub

    Public ReadOnly Property Current As PositionPart
        Get
            Return m_current
        End Get
    End Property

    ''' <summary>The option class of a design code; Nothing when the code has none.</summary>
    Public Shared Function GetOptionType(designCode As String) As Type
        Select Case designCode
            Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                Return GetType(ETAOption)
            Case "SIA 262:2013", "SIA 262:2013 03"
                Return GetType(SIA262_2013Option)
        End Select
        Return Nothing
    End Function

    ''' <summary>Keeps Current while it fits the design code, else makes the code's option anew.</summary>
    Public Sub FillComponentList(designCode As String)
        Dim optionType As Type = GetOptionType(designCode)
        If If(m_current?.GetType(), Nothing) Is optionType Then Return
        If m_current IsNot Nothing Then RemoveHandler m_current.PropertyChanged, AddressOf OnCurrentChanged
        m_current = If(optionType Is Nothing, Nothing, DirectCast(Activator.CreateInstance(optionType), PositionPart))
        If m_current IsNot Nothing Then AddHandler m_current.PropertyChanged, AddressOf OnCurrentChanged
    End Sub

    Private Sub OnCurrentChanged(sender As Object, e As PropertyChangedEventArgs)
        OnPropertyChanged(e.PropertyName)
    End Sub

    Public Overrides Function GetXMLValues() As String
        Return If(m_current?.GetXMLValues(), String.Empty)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode IsNot Nothing Then m_current?.SetXMLValues(xmlNode)
    End Sub

End Class

''' <summary>The options of the ETA codes: the soil pressure under a footing found iteratively (off by default).</summary>
<Serializable>
Public Class ETAOption
    Inherits PositionPart

    Private m_isSoilPressureIterative As Boolean

    Public Sub New()
        MyBase.New("Current")
    End Sub

    Public Property IsSoilPressureIterative As Boolean
        Get
            Return m_isSoilPressureIterative
        End Get
        Set(value As Boolean)
            SetValue(m_isSoilPressureIterative, value, "IsSoilPressureIterative")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        Return ValueString("IsSoilPressureIterative", m_isSoilPressureIterative)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_isSoilPressureIterative = ReadValue(xmlNode, "IsSoilPressureIterative", m_isSoilPressureIterative)
    End Sub

End Class

''' <summary>The SIA 262:2013 approximation level that only checks a design.</summary>
Public Enum EApproximationLevel
    IfDesignHasToBeCheckedOnly = 1
End Enum

''' <summary>
''' The options of SIA 262:2013: approximation level 1 to 3 (2 by default, rs = 0.22 l), the
''' reinforcement for the deformation capacity, and at level 3 the entered rs and msd in x and y.
''' Changes of rs are raised as "Current.Rs", of msd as "Current.Msd".
''' </summary>
<Serializable>
Public Class SIA262_2013Option
    Inherits PositionPart

    Private m_approximationLevel As Integer = 2
    Private m_isReinforcementToEnsureTheDeformationCapacity As Boolean

    Public Sub New()
        MyBase.New("Current")
        RsX = NewMeasurement("Rs", 0, Linear.mm)
        RsY = NewMeasurement("Rs", 0, Linear.mm)
        MsdX = NewMeasurement("Msd", 0, LineMoment.Nmm_mm)
        MsdY = NewMeasurement("Msd", 0, LineMoment.Nmm_mm)
    End Sub

    Public Property ApproximationLevel As Integer
        Get
            Return m_approximationLevel
        End Get
        Set(value As Integer)
            SetValue(m_approximationLevel, value, "ApproximationLevel")
        End Set
    End Property

    Public Property IsReinforcementToEnsureTheDeformationCapacity As Boolean
        Get
            Return m_isReinforcementToEnsureTheDeformationCapacity
        End Get
        Set(value As Boolean)
            SetValue(m_isReinforcementToEnsureTheDeformationCapacity, value, "IsReinforcementToEnsureTheDeformationCapacity")
        End Set
    End Property

    Public ReadOnly Property RsX As MeasurementProperty(Of Linear)

    Public ReadOnly Property RsY As MeasurementProperty(Of Linear)

    Public ReadOnly Property MsdX As MeasurementProperty(Of LineMoment)

    Public ReadOnly Property MsdY As MeasurementProperty(Of LineMoment)

    Public Overrides Function GetXMLValues() As String
        Return ValueString("ApproximationLevel", m_approximationLevel) &
               ValueString("IsReinforcementToEnsureTheDeformationCapacity", m_isReinforcementToEnsureTheDeformationCapacity) &
               ValueString("RsX", RsX(Linear.mm)) & ValueString("RsY", RsY(Linear.mm)) &
               ValueString("MsdX", MsdX(LineMoment.Nmm_mm)) & ValueString("MsdY", MsdY(LineMoment.Nmm_mm))
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_approximationLevel = ReadValue(xmlNode, "ApproximationLevel", m_approximationLevel)
        m_isReinforcementToEnsureTheDeformationCapacity = ReadValue(xmlNode, "IsReinforcementToEnsureTheDeformationCapacity", m_isReinforcementToEnsureTheDeformationCapacity)
        RsX(Linear.mm) = ReadValue(xmlNode, "RsX", RsX(Linear.mm))
        RsY(Linear.mm) = ReadValue(xmlNode, "RsY", RsY(Linear.mm))
        MsdX(LineMoment.Nmm_mm) = ReadValue(xmlNode, "MsdX", MsdX(LineMoment.Nmm_mm))
        MsdY(LineMoment.Nmm_mm) = ReadValue(xmlNode, "MsdY", MsdY(LineMoment.Nmm_mm))
    End Sub

End Class
