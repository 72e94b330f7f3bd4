/*
 * Exposes three read-only colours that drawing code can read.
 */
using System.Drawing;

namespace HdbZ.Graphic2D
{
    public interface IColorProxyController
    {
        Color HdbZColor1 { get; }

        Color HdbZColor2 { get; }

        Color DimensionLineColor { get; }
    }
}
