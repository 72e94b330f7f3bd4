using System;
using SellaVia.Math;

namespace Pririra.Graphic.Sections
{
    /// <summary>
    /// Turning sense of an arc in the drawing plane: Forward (CCW) turns counterclockwise,
    /// Backward (CW) clockwise.
    /// </summary>
    public enum EMathRotation
    {
        Forward,
        Backward,
        CCW = Forward,
        CW = Backward
    }

    /// <summary>One piece of a path of connected line and arc sections.</summary>
    public interface ISection
    {
    }

    public interface ILineSection : ISection
    {
        Vector2D StartVector { get; }
        Vector2D EndVector { get; }
    }

    public interface IArcSection : ISection
    {
        Vector2D CenterVector { get; }
        EMathRotation Rotation { get; }

        /// <summary>Degrees swept from the start to the end point in the sense of Rotation, 0 to 360.</summary>
        double TotalAngle { get; }
    }

    public class LineSection : ILineSection
    {
        public Vector2D StartVector { get; set; }
        public Vector2D EndVector { get; set; }
    }

    public class ArcSection : IArcSection
    {
        public Vector2D CenterVector { get; set; }
        public Vector2D StartVector { get; set; }
        public Vector2D EndVector { get; set; }
        public double Radius { get; set; }
        public EMathRotation Rotation { get; set; }

        public double TotalAngle
        {
            get
            {
                double start = (StartVector - CenterVector).Angle;
                double end = (EndVector - CenterVector).Angle;
                double angle = Rotation == EMathRotation.Forward ? end - start : start - end;
                angle %= 360;
                return angle < 0 ? angle + 360 : angle;
            }
        }
    }
}
