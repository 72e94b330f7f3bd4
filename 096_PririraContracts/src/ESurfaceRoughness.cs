/*
 * Joint roughness classes; ValueFactoty gives every member it does not list its default factors.
 */
namespace Pririra.Contracts
{
    public enum ESurfaceRoughness
    {
        Undefined,
        VerySmooth,
        Smooth,
        Rough,
        VeryRough,
        Depressions,
        Medium,
        Plus,
        Lowered,
        Standard,
        Normal,
        Custom
    }
}
