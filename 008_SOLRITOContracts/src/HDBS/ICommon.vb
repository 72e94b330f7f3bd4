Namespace HDBS
''' <summary>
''' Adds the design code, the support type and the shear reinforcement input type to IBaseCommon.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface ICommon
    Inherits IBaseCommon

    ''' <summary>The ID of the design code, e.g. "EC2D" or "SIA 262".</summary>
    ReadOnly Property DesignCode As String

    Property SupportType As ESupportType

    Property ShearReinforcementInputType As EShearReinforcementInputType
End Interface
End Namespace
