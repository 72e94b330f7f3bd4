/*
 * Holds the dimensions that fix a lattice girder's 3D geometry. As a struct of readonly fields it
 * uses default value equality over those fields, so PririraModel3DFactory can key its geometry
 * cache on it and reuse one mesh set for girders of equal shape.
 */
using System;
using Pririra.Contracts;
using SellaVia.Measurement;

namespace Pririra.Graphic3D
{
    internal struct LatticeGirderGeoData
    {
        public readonly double h;
        public readonly double l;
        public readonly double a;
        public readonly double ulod;
        public readonly Degree α;
        public readonly double ds1;
        public readonly double ds2;
        public readonly double r1;
        public readonly double r2;

        public LatticeGirderGeoData(double h, double l, double a, double ulod, Degree α, double ds1, double ds2)
        {
            this.h = h;
            this.l = l;
            this.a = a;
            this.ulod = ulod;
            this.α = α;
            this.ds1 = ds1;
            this.ds2 = ds2;
            // Radii are half the diameters, e.g. ds1 9 gives r1 4.5.
            r1 = ds1 / 2;
            r2 = ds2 / 2;
        }

        public static LatticeGirderGeoData FromLatticeGirder(ILatticeGirder latticeGirder)
        {
            if (latticeGirder == null)
                throw new ArgumentNullException(nameof(latticeGirder));

            // Only height, length and upper loop come from the girder; a is fixed at 30 and the
            // diameters at 9 and 10, whose halves match the radii 4.5 and 5 passed to GetAlpha,
            // whose radian result is wrapped as a Degree.
            return new LatticeGirderGeoData(latticeGirder.Height, latticeGirder.Length, 30, latticeGirder.UpperLoopOfDiagonals,
                Degree.Create(PririraExtensions.GetAlpha(latticeGirder.Height, 4.5, 5, 30), Degree.RAD), 9, 10);
        }
    }
}
