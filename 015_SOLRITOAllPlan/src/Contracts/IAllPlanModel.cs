using System.Collections.Generic;
using SellaVia.Math;

namespace SOLRITO.AllPlan.Contracts
{
    /// <summary>
    /// The model read from an Allplan file, as the viewer of the model draws it.
    /// </summary>
    public interface IAllPlanModel
    {
        PointD AgentPoint { get; }
        IList<PointD> SlabPoints { get; }
        IList<IXML_Column> Columns { get; }
        IList<IXML_Wall> Walls { get; }
        IList<IXML_Opening> Openings { get; }
        IXML_Mesh Mesh { get; }
        IList<IXML_PointLoad> PointLoads { get; }
        IList<IXML_LineLoad> LineLoads { get; }
        double MaxPointLoad { get; }
        double MaxLineLoad { get; }
    }
}
