/*
 * Serializable record behind IXML_Material holding a material's number, a name and four double
 * properties, with no logic of its own.
 */
using SOLRITO.AllPlan.Contracts;
using System;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_Material : IXML_Material
    {
        public int Nr { get; set; }

        public string Name { get; set; }

        public double e { get; set; }

        public double Mi { get; set; }

        public double Gamma { get; set; }

        public double AlphaT { get; set; }
    }
}
