/*
 * One element: its name, its bar, clamping-plate and T-piece geometry, its bounds, bar distance
 * and two axis angles. Only ElementType can change, and it marks the element as main or
 * constructive.
 */
using SellaVia.Measurement;
using System.ComponentModel;
using System.Drawing;

namespace HdbZ.Contracts
{
    /// <summary>
    /// ExpandableObjectConverter lets a property grid show the members as expandable
    /// sub-properties.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]

    public interface IHDBZ
    {
        string Name { get; }

        IBarGeometry Bar { get; }

        IClampingPlateGeometry ClampingPlate { get; }

        ITpieceGeometry Tpiece { get; }

        RectangleF Bounds { get; }

        Linear BarDistance { get; }

        EElementType ElementType { get; set; }

        Degree AngleAxisX { get; }

        Degree AngleAxisZ { get; }
    }

    public enum EElementType
    {
        MainElement,
        ConstructiveElement
    }
}
