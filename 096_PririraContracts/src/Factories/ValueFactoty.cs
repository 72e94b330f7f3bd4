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
