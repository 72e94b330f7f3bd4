/*
 * Computes a girder's diagonal angle in radians from its height, with fixed radii 4.5 and 5 and
 * spacing 30.
 */
using System;
using Pririra.Contracts;

namespace Pririra.Graphic3D
{
    public static class PririraExtensions
    {
        public static double GetAlpha(this ILatticeGirder latticeGirder)
        {
            if (latticeGirder == null)
                throw new ArgumentNullException(nameof(latticeGirder));

            return GetAlpha(latticeGirder.Height, 4.5, 5, 30);
        }

        /// <summary>
        /// With h = 100: b = √(81.5² + 20.5²) ≈ 84.04, and asin(0.2439) − asin(0.1130) ≈ 0.133 rad.
        /// </summary>
        public static double GetAlpha(double h, double r1, double r2, double a)
        {
            double b = Math.Sqrt(Math.Pow((h - (r1 * 2)) - r1 - r2, 2) + Math.Pow(a - r1 - r2, 2));
            return Math.Asin((a - r1 - r2) / b) - Math.Asin((r1 + r2) / b);
        }
    }
}
