Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

''' <summary>
''' The options of the lattice girder input (041 OptionsPririra and OptionsPririraPlus): the shear
''' check at the joint, the arrangement strategy and the PLUS limits of the arrangement.
''' </summary>
Partial Public Class PririraOptions

    ''' <summary>
    ''' The backing fields are filled directly by SetInputXMLValues, so loading XML bypasses the
    ''' property setters, while every setter passes field, new value and its own name to SetValue.
    ''' </summary>
    Private m_verificationOfShear As Boolean
    Private m_arrangementStrategy As EArrangementStrategy
    ''' <summary>
    ''' Each count has its own manual-input flag; the count is stored and written whatever its flag
    ''' says, so switching a flag off keeps the entered count for when it is switched on again.
    ''' </summary>
    Private m_isManualInputMaxGirdFrontCount As Boolean
    Private m_maxGirdFrontCount As Integer
    Private m_isManualInputMaxGirdBesidesCount As Boolean
    Private m_maxGirdBesidesCount As Integer

    ''' <summary>Whether the shear at the joint (interface) is verified.</summary>
    Public Property VerificationOfShear As Boolean
        Get
            Return m_verificationOfShear
        End Get
        Set(value As Boolean)
            ' Passing the name "VerificationOfShear" to SetValue instead of assigning the field is
            ' what lets listeners learn of the change under that name.
            SetValue(m_verificationOfShear, value, "VerificationOfShear")
        End Set
    End Property

    Public Property ArrangementStrategy As EArrangementStrategy
        Get
            Return m_arrangementStrategy
        End Get
        Set(value As EArrangementStrategy)
            ' The enum value is kept as is; this setter does not check it against a particular
            ' member.
            SetValue(m_arrangementStrategy, value, "ArrangementStrategy")
        End Set
    End Property

    ''' <summary>The distance of the lattice girders beside the column.</summary>
    Public ReadOnly Property DistanceBesideColumn As IMeasurementProperty(Of Linear) = NewMeasurement("DistanceBesideColumn", 0, Linear.mm)

    ''' <summary>The longest lattice girder of the arrangement.</summary>
    Public ReadOnly Property MaxLatticeGirderLength As IMeasurementProperty(Of Linear) = NewMeasurement("MaxLatticeGirderLength", 0, Linear.mm)

    ''' <summary>Whether the count of girders in front of the column is entered.</summary>
    Public Property IsManualInputMaxGirdFrontCount As Boolean
        Get
            Return m_isManualInputMaxGirdFrontCount
        End Get
        Set(value As Boolean)
            SetValue(m_isManualInputMaxGirdFrontCount, value, "IsManualInputMaxGirdFrontCount")
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted here, 0 or negative included; no bound is applied whether or not
    ''' IsManualInputMaxGirdFrontCount is set.
    ''' </summary>
    Public Property MaxGirdFrontCount As Integer
        Get
            Return m_maxGirdFrontCount
        End Get
        Set(value As Integer)
            SetValue(m_maxGirdFrontCount, value, "MaxGirdFrontCount")
        End Set
    End Property

    ''' <summary>Whether the count of girders beside the column is entered.</summary>
    Public Property IsManualInputMaxGirdBesidesCount As Boolean
        Get
            Return m_isManualInputMaxGirdBesidesCount
        End Get
        Set(value As Boolean)
            SetValue(m_isManualInputMaxGirdBesidesCount, value, "IsManualInputMaxGirdBesidesCount")
        End Set
    End Property

    ''' <summary>
    ''' Mirrors MaxGirdFrontCount for the girders beside the column, with
    ''' IsManualInputMaxGirdBesidesCount as its flag.
    ''' </summary>
    Public Property MaxGirdBesidesCount As Integer
        Get
            Return m_maxGirdBesidesCount
        End Get
        Set(value As Integer)
            SetValue(m_maxGirdBesidesCount, value, "MaxGirdBesidesCount")
        End Set
    End Property

    ''' <summary>
    ''' Writes the eight input values in a fixed order under the same names SetInputXMLValues reads.
    ''' Both measurements are written in mm, so a distance entered as 0.5 m is stored as 500.
    ''' </summary>
    Private Function GetInputXMLValues() As String
        Return ValueString("VerificationOfShear", m_verificationOfShear) & ValueString("ArrangementStrategy", m_arrangementStrategy) &
               ValueString("DistanceBesideColumn", DistanceBesideColumn(Linear.mm)) & ValueString("MaxLatticeGirderLength", MaxLatticeGirderLength(Linear.mm)) &
               ValueString("IsManualInputMaxGirdFrontCount", m_isManualInputMaxGirdFrontCount) & ValueString("MaxGirdFrontCount", m_maxGirdFrontCount) &
               ValueString("IsManualInputMaxGirdBesidesCount", m_isManualInputMaxGirdBesidesCount) & ValueString("MaxGirdBesidesCount", m_maxGirdBesidesCount)
    End Function

    ''' <summary>
    ''' Each read passes the value the object holds as the fallback, so a child element absent from
    ''' the XML leaves that value unchanged instead of resetting it.
    ''' </summary>
    Private Sub SetInputXMLValues(xmlNode As XmlNode)
        m_verificationOfShear = ReadValue(xmlNode, "VerificationOfShear", m_verificationOfShear)
        m_arrangementStrategy = ReadValue(xmlNode, "ArrangementStrategy", m_arrangementStrategy)
        ' The measurements are read back in mm, the unit GetInputXMLValues writes them in, so a
        ' value round-trips unchanged.
        DistanceBesideColumn(Linear.mm) = ReadValue(xmlNode, "DistanceBesideColumn", DistanceBesideColumn(Linear.mm))
        MaxLatticeGirderLength(Linear.mm) = ReadValue(xmlNode, "MaxLatticeGirderLength", MaxLatticeGirderLength(Linear.mm))
        m_isManualInputMaxGirdFrontCount = ReadValue(xmlNode, "IsManualInputMaxGirdFrontCount", m_isManualInputMaxGirdFrontCount)
        m_maxGirdFrontCount = ReadValue(xmlNode, "MaxGirdFrontCount", m_maxGirdFrontCount)
        m_isManualInputMaxGirdBesidesCount = ReadValue(xmlNode, "IsManualInputMaxGirdBesidesCount", m_isManualInputMaxGirdBesidesCount)
        m_maxGirdBesidesCount = ReadValue(xmlNode, "MaxGirdBesidesCount", m_maxGirdBesidesCount)
    End Sub

End Class
