// Stand-in for devDept Eyeshot (devDept.Graphics): materials, render setting enums and the point conversion helper.
using System.Drawing;

namespace devDept.Graphics
{
    public enum shadowType
    {
        None
    }

    public enum silhouettesDrawingType
    {
        None,
        Never
    }

    public class Material
    {
        public Material(string name, Color diffuse)
        {
            Name = name;
            Diffuse = diffuse;
        }

        /// <summary>
        /// Ambient, shininess, reflectivity and texture are dropped in this stub; Eyeshot's
        /// Material keeps them.
        /// </summary>
        public Material(string name, Color ambient, Color diffuse, float shininess, float reflectivity, Bitmap texture) : this(name, diffuse)
        {
        }

        public string Name { get; }

        public Color Diffuse { get; set; }

        public double Density { get; set; }
    }

    public static class RenderContextUtility
    {
        public static Point ConvertPoint(System.Windows.Point point)
        {
            return new Point((int)point.X, (int)point.Y);
        }
    }
}
