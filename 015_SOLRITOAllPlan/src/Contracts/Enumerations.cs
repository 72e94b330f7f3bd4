namespace SOLRITO.AllPlan.Contracts
{
    /// <summary>The shape of a column or an opening in the Allplan model.</summary>
    public enum eTypColumn
    {
        Rectangle,
        Circle,
        Polygon,
        RegularPolygon,
        Trapezoid,
        Wall,
    }

    /// <summary>
    /// Where a column stands in the slab: inner (no slab edge near it), border (at one slab edge)
    /// or edge (at two slab edges that meet, a corner).
    /// </summary>
    public enum eColumnPosition
    {
        inner,
        border,
        edge,
    }
}
