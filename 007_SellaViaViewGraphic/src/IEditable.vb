Namespace Global.SellaVia

    ''' <summary>A clickable element whose value the user can edit; a click then raises DoEdit.</summary>
    Public Interface IEditable
        Inherits ViewGraphic.IMouseClick
        Property allowEdit() As Boolean
    End Interface

End Namespace
