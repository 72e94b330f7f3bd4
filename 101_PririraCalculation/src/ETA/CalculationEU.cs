// Declared with only the members that the test writer (039) reads. The lattice-girder calculation
// to the ETA is not in this repository: this computes nothing, and nothing creates it while the
// provider (CalculationStrategyProvider) offers no calculation.
using System.Collections.Generic;
using SOLRITO.Contracts.EnumDictionary;

namespace Pririra.Calculation.ETA
{
    /// <summary>
    /// The lattice-girder calculation to the ETA: its inputs (forces in N, lengths in mm), the
    /// inner and outer perimeter values, the required reinforcement and the lattice girders placed.
    /// </summary>
    public class CalculationEU
    {
        public double VEd { get; }
        public double BetaFactor { get; }
        public double h { get; }
        public double d { get; }
        public double a { get; }
        public double b { get; }
        public double c { get; }
        public double e { get; }
        public double co { get; }
        public double cu { get; }
        public string Concrete { get; }
        public double roh { get; }

        public double ACrit { get; }
        public double u0 { get; }
        public double u1 { get; }
        public double kappa { get; }
        public double CRdc { get; }
        public double vRdc1_m2 { get; }
        public double min_vRdc_m_crit { get; }
        public double VRdc { get; }
        public double VRdmax { get; }
        public double vmin_m2 { get; }

        public double ua_req { get; }
        public double ls_req { get; }
        public double ls_prov { get; }
        public double CRdc_a { get; }
        public double vRdc_a_m2 { get; }
        public double min_vRdc_m_a { get; }
        public double VRdc_a { get; }
        public double vmin_a_m2 { get; }

        public double MinRhoMoments { get; }
        public double MinRhoMomentsX { get; }
        public double MinRhoMomentsY { get; }

        public bool Is_As_necessary { get; }
        public IList<double> As_Req { get; }
        public IList<double> AsReq { get; }
        public IList<double> AsReqUaDelta1cm { get; }

        public LatticeGirderArrangement Arrangement { get; }
        public PerimeterType InnerPerimeterType { get; }
        public PerimeterType OuterPerimeterType { get; }
    }
}
