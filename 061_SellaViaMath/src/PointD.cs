namespace SellaVia.Math
{
    /// <summary>Mutable point (X, Y, and a Z the plane functions ignore); the Geo functions move it in place.</summary>
    [System.Serializable]
    public class PointD
    {
        public PointD() { }

        public PointD(double x, double y)
        {
            X = x;
            Y = y;
        }

        public PointD(double x, double y, double z) : this(x, y)
        {
            Z = z;
        }

        public double X { get; set; }

        public double Y { get; set; }

        /// <summary>Height; the plane functions ignore it.</summary>
        public double Z { get; set; }
    }
}
