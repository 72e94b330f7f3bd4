Imports System.Text
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The inner and outer perimeter option of a load, held as the design code's own enums and read
''' through IPerimeterOption as Integer values. Option 0 is the default. Changes are raised as
''' "ClassName.InnerOptions" / "ClassName.OuterOptions".
''' </summary>
<Serializable>
Public MustInherit Class InnerOuterPerimeterOptionsBase(Of TInner As Structure, TOuter As Structure)
    Inherits PositionPart
    Implements IPerimeterOption

    Private m_innerOptions As TInner
    Private m_outerOptions As TOuter

    Protected Sub New(partName As String)
        MyBase.New(partName)
    End Sub

    Public Property InnerOptions As TInner
        Get
            Return m_innerOptions
        End Get
        Set(value As TInner)
            SetValue(m_innerOptions, value, "InnerOptions")
        End Set
    End Property

    Public Property OuterOptions As TOuter
        Get
            Return m_outerOptions
        End Get
        Set(value As TOuter)
            SetValue(m_outerOptions, value, "OuterOptions")
        End Set
    End Property

    ''' <summary>Every member of the inner option enum.</summary>
    Public ReadOnly Property AllowInnerPerimeterOptions As IList Implements IPerimeterOption.AllowInnerPerimeterOptions
        Get
            Return [Enum].GetValues(GetType(TInner))
        End Get
    End Property

    Public ReadOnly Property AllowOuterPerimeterOptions As IList Implements IPerimeterOption.AllowOuterPerimeterOptions
        Get
            Return [Enum].GetValues(GetType(TOuter))
        End Get
    End Property

    Private Property IPerimeterOption_InnerOptions As Integer Implements IPerimeterOption.InnerOptions
        Get
            Return Convert.ToInt32(m_innerOptions)
        End Get
        Set(value As Integer)
            InnerOptions = CType([Enum].ToObject(GetType(TInner), value), TInner)
        End Set
    End Property

    Private Property IPerimeterOption_OuterOptions As Integer Implements IPerimeterOption.OuterOptions
        Get
            Return Convert.ToInt32(m_outerOptions)
        End Get
        Set(value As Integer)
            OuterOptions = CType([Enum].ToObject(GetType(TOuter), value), TOuter)
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        Return ValueString("InnerOptions", Convert.ToInt32(m_innerOptions)) & ValueString("OuterOptions", Convert.ToInt32(m_outerOptions))
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_innerOptions = CType([Enum].ToObject(GetType(TInner), ReadValue(xmlNode, "InnerOptions", Convert.ToInt32(m_innerOptions))), TInner)
        m_outerOptions = CType([Enum].ToObject(GetType(TOuter), ReadValue(xmlNode, "OuterOptions", Convert.ToInt32(m_outerOptions))), TOuter)
    End Sub

End Class

''' <summary>The outer option of a design code that offers none.</summary>
Public Enum ENoPerimeterOptions
    None
End Enum

''' <summary>
''' The load increase of EC2 and the ETA codes: by default β after EC2 (6.39), which the printing
''' derives; the EC2 and Default names are the same option.
''' </summary>
<Serializable>
Public Class EC2CalcOption
    Inherits InnerOuterPerimeterOptionsBase(Of EC2CalcOption.InnerPerimeterOptions, ENoPerimeterOptions)

    Public Enum InnerPerimeterOptions
        [Default] = 0
        EC2 = [Default]
    End Enum

    Public Sub New()
        MyBase.New(NameOf(EC2CalcOption))
    End Sub

    Protected Sub New(partName As String)
        MyBase.New(partName)
    End Sub

End Class

''' <summary>EC2 with the Swedish annex: adds the safety class (3 unless set).</summary>
<Serializable>
Public Class EC2SWECalcOption
    Inherits EC2CalcOption

    Private m_safetyClass As Integer = 3

    Public Sub New()
        MyBase.New(NameOf(EC2SWECalcOption))
    End Sub

    Public Property SafetyClass As Integer
        Get
            Return m_safetyClass
        End Get
        Set(value As Integer)
            SetValue(m_safetyClass, value, "SafetyClass")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        Return MyBase.GetXMLValues() & ValueString("SafetyClass", m_safetyClass)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        MyBase.SetXMLValues(xmlNode)
        m_safetyClass = ReadValue(xmlNode, "SafetyClass", m_safetyClass)
    End Sub

End Class

''' <summary>DIN 1045-1: the inner perimeter after DIN 1045-1; an outer perimeter is optional.</summary>
<Serializable>
Public Class DIN1045_1CalcOption
    Inherits InnerOuterPerimeterOptionsBase(Of DIN1045_1CalcOption.InnerPerimeterOptions, DIN1045_1CalcOption.OuterPerimeterOptions)

    Public Enum InnerPerimeterOptions
        DIN1045
    End Enum

    Public Enum OuterPerimeterOptions
        None
    End Enum

    Public Sub New()
        MyBase.New(NameOf(DIN1045_1CalcOption))
    End Sub

End Class

''' <summary>
''' HDB + DIN 1045-1 and the codes that share its approval: where β and βred come from (the HDB
''' approval, DAfStb booklets 240/525/600/691, DIN 1045-1) for the inner and the outer perimeter.
''' </summary>
<Serializable>
Public Class HDBDIN1045_1CalcOption
    Inherits InnerOuterPerimeterOptionsBase(Of HDBDIN1045_1CalcOption.InnerPerimeterOptions, HDBDIN1045_1CalcOption.OuterPerimeterOptions)

    Public Enum InnerPerimeterOptions
        HDB_Zulassung
        Heft_525
        DIN1045
        DAfStbHeft_600
        DAfStbHeft_240
        Heft_691
    End Enum

    Public Enum OuterPerimeterOptions
        HDB_Zulassung
        Heft_525
        DIN1045
        DAfStbHeft600_mit_Einschnürung
        NichtBewehrt
    End Enum

    Public Sub New()
        MyBase.New(NameOf(HDBDIN1045_1CalcOption))
    End Sub

End Class

''' <summary>
''' The spread widths LA to LD and the column type of the SIA 262 load increase with spread.
''' Changes are raised as "ClassName.LA" ... "ClassName.ColumnType".
''' </summary>
<Serializable>
Public MustInherit Class SIA262SpreadOptionsBase(Of TInner As Structure)
    Inherits InnerOuterPerimeterOptionsBase(Of TInner, ENoPerimeterOptions)
    Implements ISIA262WithSpreadCalculation

    Private Shared ReadOnly s_names As String() = {"LA", "LB", "LC", "LD"}
    Private ReadOnly m_widths As Linear() = {New Linear, New Linear, New Linear, New Linear}
    Private m_columnType As EnumDictionary.ColumnTypeKeSIA

    Protected Sub New(partName As String)
        MyBase.New(partName)
    End Sub

    Public Property LA(unit As MeasurementUnit(Of Linear)) As Double Implements ISIA262WithSpreadCalculation.LA
        Get
            Return m_widths(0).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_widths(0), unit, value, "LA")
        End Set
    End Property

    Public Property LB(unit As MeasurementUnit(Of Linear)) As Double Implements ISIA262WithSpreadCalculation.LB
        Get
            Return m_widths(1).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_widths(1), unit, value, "LB")
        End Set
    End Property

    Public Property LC(unit As MeasurementUnit(Of Linear)) As Double Implements ISIA262WithSpreadCalculation.LC
        Get
            Return m_widths(2).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_widths(2), unit, value, "LC")
        End Set
    End Property

    Public Property LD(unit As MeasurementUnit(Of Linear)) As Double Implements ISIA262WithSpreadCalculation.LD
        Get
            Return m_widths(3).Value(unit)
        End Get
        Set(value As Double)
            SetValue(m_widths(3), unit, value, "LD")
        End Set
    End Property

    Public Property ColumnType As EnumDictionary.ColumnTypeKeSIA Implements ISIA262WithSpreadCalculation.ColumnType
        Get
            Return m_columnType
        End Get
        Set(value As EnumDictionary.ColumnTypeKeSIA)
            SetValue(m_columnType, value, "ColumnType")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        Dim sb As New StringBuilder(MyBase.GetXMLValues())
        For i As Integer = 0 To 3
            sb.Append(ValueString(s_names(i), m_widths(i).Value(Linear.mm)))
        Next
        Return sb.Append(ValueString("ColumnType", m_columnType)).ToString()
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        MyBase.SetXMLValues(xmlNode)
        For i As Integer = 0 To 3
            m_widths(i).Value(Linear.mm) = ReadValue(xmlNode, s_names(i), m_widths(i).Value(Linear.mm))
        Next
        m_columnType = ReadValue(xmlNode, "ColumnType", m_columnType)
    End Sub

End Class

''' <summary>SIA 262: the load increase with fixed end moments (default) or with spread.</summary>
<Serializable>
Public Class SIA262CalcOption
    Inherits SIA262SpreadOptionsBase(Of SIA262CalcOption.InnerPerimeterOptions)

    Public Enum InnerPerimeterOptions
        LoadIncreaseWithFixEndMoments
        LoadIncreaseWithSpread
    End Enum

    Public Sub New()
        MyBase.New(NameOf(SIA262CalcOption))
    End Sub

End Class
