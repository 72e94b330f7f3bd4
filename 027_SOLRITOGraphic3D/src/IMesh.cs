/*
 * A mesh that supplies WPF geometry and can switch automatic refresh.
 */
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    internal interface IMesh
    {
        bool AutoRefresh { get; set; }
        MeshGeometry3D Geometry { get; }
    }
}
