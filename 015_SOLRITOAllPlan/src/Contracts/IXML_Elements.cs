using System.Collections.Generic;
using SellaVia.Math;

namespace SOLRITO.AllPlan.Contracts
{
    /// <summary>A column of the Allplan model: its ground-plan outline.</summary>
    public interface IXML_Column
    {
        List<PointD> Points { get; }
    }

    /// <summary>A wall of the Allplan model: its outline and its axis.</summary>
    public interface IXML_Wall
    {
        List<PointD> Points { get; }
        PointD StartPoint { get; }
        PointD EndPoint { get; }
    }

    /// <summary>An opening of the slab: its outline.</summary>
    public interface IXML_Opening
    {
        List<PointD> Points { get; }
    }

    /// <summary>A beam of the Allplan model.</summary>
    public interface IXML_Beam
    {
    }

    /// <summary>The finite element mesh of the slab.</summary>
    public interface IXML_Mesh
    {
        List<IXML_FEM_Element> FEM_Elements { get; }
    }

    /// <summary>
    /// A slab element of the mesh: its outline, its reinforcement region and material (numbers
    /// from 1), and its basic reinforcement top and bottom in both directions.
    /// </summary>
    public interface IXML_FEM_Element
    {
        List<PointD> Points { get; }
        int ReinforcementRegionNo { get; }
        int MaterialNo { get; }
        double xsiT { get; }
        double etaT { get; }
        double xsiB { get; }
        double etaB { get; }
    }

    /// <summary>A point support with the largest and smallest of its reactions.</summary>
    public interface IXML_PointLoad
    {
        PointD Point { get; }
        double Max { get; }
        double Min { get; }
        double AbsMax { get; }
    }

    /// <summary>A line support: its ends, its point reactions and the loads taken from them.</summary>
    public interface IXML_LineLoad
    {
        PointD StartPoint { get; }
        PointD EndPoint { get; }
        List<IXML_PointLoad> PointLoads { get; }
        double MaxValue_Averange { get; }
        double MinValue_Averange { get; }
        double AbsValue_Max { get; }
        double AbsValue_Averange { get; }
        double AbsValue_Triangle { get; }
    }

    /// <summary>A material of the mesh, e.g. "C25/30".</summary>
    public interface IXML_Material
    {
        string Name { get; }
    }

    /// <summary>
    /// A reinforcement region of the mesh: the distances of the tensile reinforcement from the
    /// faces and the reinforcement per direction, top and bottom.
    /// </summary>
    public interface IXML_ReinforcementRegion
    {
        double DistTensileReinfXsiT { get; }
        double DistTensileReinfEtaT { get; }
        double DistTensileReinfXsiB { get; }
        double DistTensileReinfEtaB { get; }
        double DirXsiT { get; }
        double DirEtaT { get; }
        double DirXsiB { get; }
        double DirEtaB { get; }
    }
}
