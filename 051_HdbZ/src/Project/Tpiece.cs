/*
 * Stores the T-piece's diameter, height and width, each starting as a default Linear rather than
 * null.
 */
using HdbZ.Contracts;
using SellaVia.Measurement;

namespace HdbZ.Project
{
    public class Tpiece : ITpieceGeometry
    {
        public Linear Diameter { get; set; } = new Linear();

        public Linear Height { get; set; } = new Linear();

        public Linear Width { get; set; } = new Linear();
    }
}
