''' <summary>
''' Carries IVarNameWrapper where IValidationMessage carries plain property-name strings; Source
''' is a Uri, not an EValidationType.
''' </summary>
Public Interface IValidationDisplayMessage
    ''' <summary> Message type </summary>
    ReadOnly Property Source As Uri

    ''' <summary> Message Text </summary>
    ReadOnly Property Text As String

    ''' <summary> relevant Property Name </summary>
    ReadOnly Property PropertyName As IVarNameWrapper

    ''' <summary> a possibly relevant Parameter affecting this property </summary>
    ReadOnly Property DepencyProperty As IVarNameWrapper
End Interface
