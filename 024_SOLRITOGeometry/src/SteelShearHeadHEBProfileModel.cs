/*
 * Stores the section sizes of an HEB shear-head profile as Linear values; the constructor reads
 * each of its five numbers as millimetres, and the private setters keep them fixed afterwards.
 */
using SellaVia.Measurement;

namespace SOLRITO.Geometry
{
    internal class SteelShearHeadHEBProfileModel : ISteelShearHeadProfileModel
    {
        public SteelShearHeadHEBProfileModel(double h, double b, double tg, double ts, double r)
        {
            H = Linear.Create(h, Linear.mm);
            B = Linear.Create(b, Linear.mm);
            TG = Linear.Create(tg, Linear.mm);
            TS = Linear.Create(ts, Linear.mm);
            R = Linear.Create(r, Linear.mm);
        }

        public Linear H { get; private set; }

        public Linear B { get; private set; }

        public Linear TG { get; private set; }

        public Linear TS { get; private set; }

        public Linear R { get; private set; }
    }
}
