using System.Windows.Media;

namespace SellaVia.Math
{
    public static class Extensions
    {
        /// <summary>Transforms the vector in place as a point (the offset counts).</summary>
        public static void TransformVector2D(this Matrix matrix, Vector2D vector)
        {
            double x = vector.X * matrix.M11 + vector.Y * matrix.M21 + matrix.OffsetX;
            vector.Y = vector.X * matrix.M12 + vector.Y * matrix.M22 + matrix.OffsetY;
            vector.X = x;
        }
    }
}
