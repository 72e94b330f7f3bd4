/*
 * A 3D view object with center and transformation translations, a size and a settable
 * transparency, moved through x, y, z calls.
 */
using System.Windows.Media.Media3D;
using SellaVia.Common;

namespace SOLRITO.Graphic3D
{
    public interface IView3DObject : IView
    {
        TranslateTransform3D Center { get; }
        TranslateTransform3D Transformation { get; }
        Vector3D Size { get; }
        int Transparency { get; set; }

        void center(double x, double y, double z);
        void transform(double x, double y, double z);
    }
}
