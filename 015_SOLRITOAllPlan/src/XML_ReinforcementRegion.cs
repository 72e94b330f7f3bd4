/*
 * Serializable record behind IXML_ReinforcementRegion for one reinforcement region. It holds a
 * number, a compression reinforcement flag, four direction values and eight distance values, named
 * in pairs for xsi and eta at T and B, and computes nothing.
 */
using SOLRITO.AllPlan.Contracts;
using System;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_ReinforcementRegion : IXML_ReinforcementRegion
    {
        public int Nr { get; set; }
        public bool isCompressionReinf { get; set; }
        public double DirXsiT { get; set; }

        public double DirEtaT { get; set; }

        public double DirXsiB { get; set; }

        public double DirEtaB { get; set; }

        public double DistTensileReinfXsiT { get; set; }
        public double DistCompressionReinfXsiT { get; set; }
        public double DistTensileReinfEtaT { get; set; }
        public double DistCompressionReinfEtaT { get; set; }

        public double DistTensileReinfXsiB { get; set; }
        public double DistCompressionReinfXsiB { get; set; }
        public double DistTensileReinfEtaB { get; set; }
        public double DistCompressionReinfEtaB { get; set; }
    }
}
