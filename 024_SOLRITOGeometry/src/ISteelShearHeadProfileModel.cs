using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// The cross-section of a steel shear head's profile (U or HEB); each 3D builder casts it to
    /// the profile model it draws.
    /// </summary>
    public interface ISteelShearHeadProfileModel
    {
    }

    /// <summary>
    /// Column with an oval cross-section of the sides x and y.
    /// </summary>
    public interface IColumnOvalModel : IColumnRectangleModel
    {
    }
}
