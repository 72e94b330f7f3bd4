/*
 * Contract for a circular arc section that is set by center and radius. Its start and end angles
 * and vectors, sweep Angle and rotation sense are read-only.
 */
using SellaVia.Math;
using System.ComponentModel;

namespace SOLRITO.Perimeter.Contracs
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public interface IArcSection : ISection
    {
        Vector2D CenterVector { get; set; }

        double Radius { get; set; }

        double StartAngle { get; }

        double EndAngle { get; }

        double Angle { get; }

        Vector2D StartVector { get; }

        Vector2D EndVector { get; }

        EMathDirection Rotation { get; }
    }
}
