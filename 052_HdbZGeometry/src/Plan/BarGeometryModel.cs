/*
 * A bar model in the Plan namespace; it has no state, and its constructor does nothing.
 */
using HdbZ.Project;

namespace HdbZ.Geometry.Plan
{
    public class BarGeometryModel
    {
        public BarGeometryModel()
        {
        }
    }
}
