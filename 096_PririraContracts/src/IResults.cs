using System.Collections.Generic;

namespace Pririra.Contracts
{
    /// <summary>The lattice girders placed by a calculation of a position with lattice girders.</summary>
    public interface IArrangement
    {
        IList<ILatticeGirder> LatticeGirders { get; }
    }

    /// <summary>The result of a calculation with lattice girders; ErrorID 0 is a calculation without error.</summary>
    public interface IResults
    {
        IArrangement Arrangement { get; }
        int ErrorID { get; }
    }

    public interface IETAResults : IResults
    {
    }

    /// <summary>The results of a calculation with static and seismic load cases.</summary>
    public interface IETADResults
    {
        IETAResults StaticResults { get; }
    }
}
