Namespace Attributes

    ''' <summary>
    ''' Base of attributes that give the class they mark an order and a condition (IsValid).
    ''' </summary>
    Public MustInherit Class ConditionAttribute
        Inherits Attribute

        Protected Sub New(ByVal order As Integer)
            Me.Order = order
        End Sub

        Public ReadOnly Property Order As Integer

        Public MustOverride Function IsValid(ParamArray parameters() As Object) As Boolean
    End Class

End Namespace
