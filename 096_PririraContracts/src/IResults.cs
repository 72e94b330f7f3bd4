using System.Collections.Generic;
using SOLRITO.Contracts.Calculation.Perimeter;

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
        bool IsReinforcementRequired { get; }
    }

    /// <summary>
    /// The result of a calculation with lattice girders to an ETA: perimeters (u, ua,req, d), the
    /// load increase factors β and β_red, the inner and outer perimeter checks and resistances.
    /// </summary>
    public interface IETAResults : IResults
    {
        double ucrit { get; }
        double ua_req { get; }
        double d_crit { get; }
        double VRdc { get; }
        double VRdc_max { get; }
        double VRdmax_u0 { get; }
        double VEd_x_BetaFactor { get; }
        double BetaFactor { get; }
        double BetaRed { get; }
        IInnerPerimeterResultETA<SOLRITO.Contracts.EnumDictionary.PerimeterType> InnerPerimeter { get; }
        IOuterPerimeterResultETA<SOLRITO.Contracts.EnumDictionary.PerimeterType> OuterPerimeter { get; }
    }

    /// <summary>The results of a calculation with static and seismic load cases.</summary>
    public interface IETADResults
    {
        IETAResults StaticResults { get; }
        IETAResults SeismicResults { get; }
    }
}
