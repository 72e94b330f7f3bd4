Namespace HDBS
''' <summary>
''' Adds the support type and the shear reinforcement input type to IBaseCommon.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface ICommon
    Inherits IBaseCommon


    Property SupportType As ESupportType

    Property ShearReinforcementInputType As EShearReinforcementInputType
End Interface
End Namespace
