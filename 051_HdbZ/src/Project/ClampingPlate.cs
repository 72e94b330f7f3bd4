/*
 * Holds the clamping plate's dimensions, each starting as a fresh default instance so none is
 * null; HdbZ exposes it through the otherwise empty IClampingPlateGeometry contract.
 */
using HdbZ.Contracts;
using SellaVia.Measurement;

namespace HdbZ.Project
{
    /// <summary>
    /// Clamping plate dimensions a to i, h0, Height, side Angle, corner Radius and its offset.
    /// </summary>
    public class ClampingPlate : IClampingPlateGeometry
    {
        /// <summary>
        /// HdbZPosition.Clone hands the same plate object to the copy, so changing a dimension here
        /// changes it for every clone that shares the element's plate.
        /// </summary>
        public Linear a { get; set; } = new Linear();
        public Linear b { get; set; } = new Linear();
        public Linear c { get; set; } = new Linear();
        public Linear d { get; set; } = new Linear();
        public Linear e { get; set; } = new Linear();
        public Linear f { get; set; } = new Linear();
        public Linear g { get; set; } = new Linear();
        public Linear h { get; set; } = new Linear();
        public Linear i { get; set; } = new Linear();
        public Linear h0 { get; set; } = new Linear();
        public Linear Height { get; set; } = new Linear();
        public Degree Angle { get; set; } = new Degree();
        public Linear Radius { get; set; } = new Linear();
        public Linear OffsetX { get; set; } = new Linear();
        public Linear OffsetY { get; set; } = new Linear();
    }
}
