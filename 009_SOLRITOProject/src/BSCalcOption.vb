''' <summary>
''' The calculation option of a load to BS: how the load is entered (as shares g% and q% or as the
''' characteristic values Gk and Qk), which shear the load increase is given on, and how the load
''' increase is found. Changes are raised as "BSCalcOption.Name".
''' </summary>
<Serializable>
Public Class BSCalcOption
    Inherits PositionPart
    Implements ICalcOption

    ''' <summary>
    ''' Chooses whether the load is entered as the shares GPercent and QPercent or as the values
    ''' GValue and QValue; all four fields are kept and saved whichever is chosen, so switching back
    ''' restores the earlier entries.
    ''' </summary>
    Public Enum LoadInputOptions
        InputAsPercent
        InputAsValue
    End Enum

    Public Enum LoadIncreaseInputOptions
        VEff
        Vt
    End Enum

    ''' <summary>
    ''' A new instance starts at InputForLoadIncrease_p, the member with value 0, just as the other
    ''' two options start at InputAsPercent and VEff.
    ''' </summary>
    Public Enum LoadIncreaseCalculationOptions
        InputForLoadIncrease_p
        Approximation_Load15Percent
        Approximation_Load40Percent
        Equotation
    End Enum

    ''' <summary>
    ''' All fields start at zero or at the first enum member until a setter or SetXMLValues changes
    ''' them.
    ''' </summary>
    Private m_loadInputOption As LoadInputOptions
    Private m_loadIncreaseInputOption As LoadIncreaseInputOptions
    Private m_loadIncreaseCalculationOption As LoadIncreaseCalculationOptions
    Private m_gPercent As Double
    Private m_qPercent As Double
    Private m_gValue As Double
    Private m_qValue As Double

    Public Sub New()
        ' NameOf ties the part name to the class name, so renaming the class renames the part too.
        MyBase.New(NameOf(BSCalcOption))
    End Sub

    Public Property LoadInputOption As LoadInputOptions
        Get
            Return m_loadInputOption
        End Get
        Set(value As LoadInputOptions)
            ' Each setter passes the property name as a literal, the same string used as its XML
            ' key below.
            SetValue(m_loadInputOption, value, "LoadInputOption")
        End Set
    End Property

    Public Property LoadIncreaseInputOption As LoadIncreaseInputOptions
        Get
            Return m_loadIncreaseInputOption
        End Get
        Set(value As LoadIncreaseInputOptions)
            SetValue(m_loadIncreaseInputOption, value, "LoadIncreaseInputOption")
        End Set
    End Property

    Public Property LoadIncreaseCalculationOption As LoadIncreaseCalculationOptions
        Get
            Return m_loadIncreaseCalculationOption
        End Get
        Set(value As LoadIncreaseCalculationOptions)
            SetValue(m_loadIncreaseCalculationOption, value, "LoadIncreaseCalculationOption")
        End Set
    End Property

    ''' <summary>Share of the permanent load in percent.</summary>
    Public Property GPercent As Double
        Get
            Return m_gPercent
        End Get
        Set(value As Double)
            SetValue(m_gPercent, value, "GPercent")
        End Set
    End Property

    ''' <summary>Share of the live load in percent.</summary>
    Public Property QPercent As Double
        Get
            Return m_qPercent
        End Get
        Set(value As Double)
            SetValue(m_qPercent, value, "QPercent")
        End Set
    End Property

    ''' <summary>Characteristic permanent load Gk.</summary>
    Public Property GValue As Double
        Get
            Return m_gValue
        End Get
        Set(value As Double)
            SetValue(m_gValue, value, "GValue")
        End Set
    End Property

    ''' <summary>Characteristic live load Qk.</summary>
    Public Property QValue As Double
        Get
            Return m_qValue
        End Get
        Set(value As Double)
            SetValue(m_qValue, value, "QValue")
        End Set
    End Property

    Public Overrides Function GetXMLValues() As String
        ' Every value is written under a key named like its property, whatever LoadInputOption is;
        ' SetXMLValues looks each one up by the same name.
        Return ValueString("LoadInputOption", m_loadInputOption) & ValueString("LoadIncreaseInputOption", m_loadIncreaseInputOption) &
            ValueString("LoadIncreaseCalculationOption", m_loadIncreaseCalculationOption) & ValueString("GPercent", m_gPercent) &
            ValueString("QPercent", m_qPercent) & ValueString("GValue", m_gValue) & ValueString("QValue", m_qValue)
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As System.Xml.XmlNode)
        ' A missing node leaves every value as it is.
        If xmlNode Is Nothing Then Return
        ' Each field's current value is the fallback passed to ReadValue, so a file without that
        ' key keeps the present value; fields are assigned directly and bypass SetValue, so
        ' loading raises no change here.
        m_loadInputOption = ReadValue(xmlNode, "LoadInputOption", m_loadInputOption)
        m_loadIncreaseInputOption = ReadValue(xmlNode, "LoadIncreaseInputOption", m_loadIncreaseInputOption)
        m_loadIncreaseCalculationOption = ReadValue(xmlNode, "LoadIncreaseCalculationOption", m_loadIncreaseCalculationOption)
        m_gPercent = ReadValue(xmlNode, "GPercent", m_gPercent)
        m_qPercent = ReadValue(xmlNode, "QPercent", m_qPercent)
        m_gValue = ReadValue(xmlNode, "GValue", m_gValue)
        m_qValue = ReadValue(xmlNode, "QValue", m_qValue)
    End Sub

End Class
