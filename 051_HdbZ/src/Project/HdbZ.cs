/*
 * Bundles one element's bar, clamping plate, T-piece, bar spacing, plan bounds and axis angles;
 * ProductFactory fills the name, bar, bar distance and bounds, and HdbZPosition turns Bounds and
 * BarDistance into the placed outline and perimeter points.
 */
using System.Drawing;
using HdbZ.Contracts;
using SellaVia.Measurement;

namespace HdbZ.Project
{
    /// <summary>
    /// One HDB-Z element: two bars at BarDistance held by a clamping plate and a T-piece.
    /// </summary>
    public class HdbZ : IHDBZ
    {
        public string Name { get; set; }

        public BarGeometry Bar { get; set; } = new BarGeometry();

        public ClampingPlate ClampingPlate { get; set; } = new ClampingPlate();

        public Tpiece Tpiece { get; set; } = new Tpiece();

        public RectangleF Bounds { get; set; }

        public Linear BarDistance { get; set; } = new Linear();

        public EElementType ElementType { get; set; }

        public Degree AngleAxisX { get; set; } = new Degree();

        public Degree AngleAxisZ { get; set; } = new Degree();

        /// <summary>
        /// IHDBZ callers get these parts only as contract types.
        /// </summary>
        IBarGeometry IHDBZ.Bar => Bar;

        IClampingPlateGeometry IHDBZ.ClampingPlate => ClampingPlate;

        ITpieceGeometry IHDBZ.Tpiece => Tpiece;
    }
}
