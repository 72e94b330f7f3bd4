Imports System.Text
Imports System.Xml
Imports SOLRITO.Contracts

''' <summary>
''' What applies to the whole position: design code, unit (geometry) case, product, number of
''' equal columns, a comment and,
''' for HDB-S, the support type and the shear reinforcement input. Changes are raised as "Common.Name".
''' </summary>
<Serializable>
Public Class PositionCommon
    Inherits PositionPart
    Implements ICommon, Contracts.HDBS.ICommon

    Private m_designCode As String = String.Empty
    Private m_unitCase As Integer = 1
    Private m_product As EProduct
    Private m_count As Integer = 1
    Private m_comment As String = String.Empty
    Private m_supportType As Contracts.HDBS.ESupportType
    Private m_shearReinforcementInputType As Contracts.HDBS.EShearReinforcementInputType

    Public Sub New()
        MyBase.New("Common")
    End Sub

    ''' <summary>The ID of the design code, e.g. "ETAD" or "SIA 262".</summary>
    Public Property DesignCode As String Implements ICommon.DesignCode, Contracts.HDBS.ICommon.DesignCode
        Get
            Return m_designCode
        End Get
        Set(value As String)
            SetValue(m_designCode, If(value, String.Empty), "DesignCode")
        End Set
    End Property

    ''' <summary>The geometry case 1 to 10 of the column in the slab.</summary>
    Public Property UnitCase As Integer Implements IBaseCommon.UnitCase
        Get
            Return m_unitCase
        End Get
        Set(value As Integer)
            If m_unitCase = value Then Return
            ' Views hide their drawing between these two notifications.
            OnPropertyChanged("BeforeUnitCaseChanging")
            SetValue(m_unitCase, value, "UnitCase")
            OnPropertyChanged("AfterUnitCaseChanging")
        End Set
    End Property

    Public Property Product As EProduct Implements ICommon.Product
        Get
            Return m_product
        End Get
        Set(value As EProduct)
            SetValue(m_product, value, "Product")
        End Set
    End Property

    ''' <summary>The number of equal columns the position stands for.</summary>
    Public Property Count As Integer
        Get
            Return m_count
        End Get
        Set(value As Integer)
            SetValue(m_count, value, "Count")
        End Set
    End Property

    Public Property Comment As String
        Get
            Return m_comment
        End Get
        Set(value As String)
            SetValue(m_comment, If(value, String.Empty), "Comment")
        End Set
    End Property

    ''' <summary>HDB-S: end or intermediate support of the slab.</summary>
    Public Property SupportType As Contracts.HDBS.ESupportType Implements Contracts.HDBS.ICommon.SupportType
        Get
            Return m_supportType
        End Get
        Set(value As Contracts.HDBS.ESupportType)
            SetValue(m_supportType, value, "SupportType")
        End Set
    End Property

    ''' <summary>HDB-S: whether the shear reinforcement follows from the loads or is entered.</summary>
    Public Property ShearReinforcementInputType As Contracts.HDBS.EShearReinforcementInputType Implements Contracts.HDBS.ICommon.ShearReinforcementInputType
        Get
            Return m_shearReinforcementInputType
        End Get
        Set(value As Contracts.HDBS.EShearReinforcementInputType)
            SetValue(m_shearReinforcementInputType, value, "ShearReinforcementInputType")
        End Set
    End Property

    Public Overloads Function Equals(common As ICommon) As Boolean Implements ICommon.Equals
        Return MyBase.Equals(TryCast(common, PositionPart))
    End Function

    Public Overrides Function GetXMLValues() As String
        Dim sb As New StringBuilder
        sb.Append(ValueString("DesignCode", m_designCode))
        sb.Append(ValueString("UnitCase", m_unitCase))
        sb.Append(ValueString("Product", m_product))
        sb.Append(ValueString("Count", m_count))
        sb.Append(ValueString("Comment", m_comment))
        sb.Append(ValueString("SupportType", m_supportType))
        sb.Append(ValueString("ShearReinforcementInputType", m_shearReinforcementInputType))
        Return sb.ToString()
    End Function

    Public Overrides Sub SetXMLValues(xmlNode As XmlNode)
        If xmlNode Is Nothing Then Return
        m_designCode = ReadValue(xmlNode, "DesignCode", m_designCode)
        m_unitCase = ReadValue(xmlNode, "UnitCase", m_unitCase)
        m_product = ReadValue(xmlNode, "Product", m_product)
        m_count = ReadValue(xmlNode, "Count", m_count)
        m_comment = ReadValue(xmlNode, "Comment", m_comment)
        m_supportType = ReadValue(xmlNode, "SupportType", m_supportType)
        m_shearReinforcementInputType = ReadValue(xmlNode, "ShearReinforcementInputType", m_shearReinforcementInputType)
    End Sub

End Class
