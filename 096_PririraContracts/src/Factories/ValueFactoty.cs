namespace Pririra.Contracts.Factories
{
    /// <summary>
    /// Factors of the shear in the joint between concrete cast at different times (EN 1992-1-1
    /// 6.2.5 with the German national annex) by the roughness of the joint surface: cohesion c,
    /// friction mu and the strength reduction nu of vRdi,max = 0.5 nu fcd.
    /// </summary>
    public static class ValueFactoty
    {
        public static double c(ESurfaceRoughness roughness)
        {
            switch (roughness)
            {
                case ESurfaceRoughness.VerySmooth: return 0.0;
                case ESurfaceRoughness.Rough: return 0.4;
                case ESurfaceRoughness.VeryRough:
                case ESurfaceRoughness.Depressions: return 0.5;
                default: return 0.2;
            }
        }

        public static double mue(ESurfaceRoughness roughness)
        {
            switch (roughness)
            {
                case ESurfaceRoughness.VerySmooth: return 0.5;
                case ESurfaceRoughness.Rough: return 0.7;
                case ESurfaceRoughness.VeryRough:
                case ESurfaceRoughness.Depressions: return 0.9;
                default: return 0.6;
            }
        }

        /// <summary>
        /// Slope in radians of the rising run of the bent diagonal wire of a lattice girder of
        /// height h (mm): the wire (bend offset 9, bend radii 22.5 at the bottom and 14.5 at the
        /// top) rises from one bottom apex to the next top apex over half the apex spacing of
        /// 200, so (r1 + r2)(1 - cos a) + (h - 9) cos a = 100 sin a.
        /// </summary>
        public static double Alpha1(double h)
        {
            const double radii = 22.5 + 14.5;
            double a = h - 9 - radii;
            double b = 100;
            return System.Math.Atan2(a, b) + System.Math.Asin(radii / System.Math.Sqrt(a * a + b * b));
        }

        /// <summary>
        /// Direction angle in radians of the falling run, mirrored to the rising run: pi - Alpha1.
        /// </summary>
        public static double Alpha2(double h)
        {
            return System.Math.PI - Alpha1(h);
        }

        public static double nue(ESurfaceRoughness roughness)
        {
            switch (roughness)
            {
                case ESurfaceRoughness.VerySmooth: return 0.0;
                case ESurfaceRoughness.Rough: return 0.5;
                case ESurfaceRoughness.VeryRough:
                case ESurfaceRoughness.Depressions: return 0.7;
                default: return 0.2;
            }
        }
    }
}
