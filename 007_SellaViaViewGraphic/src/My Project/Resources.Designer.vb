' The project's own resources (My Project\Resources.resx), read through My.Resources.Resources.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SellaVia.ViewGraphic.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property DalnonoIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DalnonoIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Distance() As String
            Get
                Return ResourceManager.GetString("Distance", Culture)
            End Get
        End Property

        Friend ReadOnly Property Preview() As String
            Get
                Return ResourceManager.GetString("Preview", Culture)
            End Get
        End Property

        ''' <summary>{0} new line, {1} distance, {2} dx, {3} dy, {4} dz, {5}-{7} angles XY, XZ, YZ, {8} unit.</summary>
        Friend ReadOnly Property TheDistanceIs3D() As String
            Get
                Return ResourceManager.GetString("TheDistanceIs3D", Culture)
            End Get
        End Property

        ''' <summary>{0} new line, {1} distance, {2} dx, {3} dy, {4} angle, {5} unit.</summary>
        Friend ReadOnly Property TheDistanceIs2D() As String
            Get
                Return ResourceManager.GetString("TheDistanceIs2D", Culture)
            End Get
        End Property

    End Module

End Namespace
