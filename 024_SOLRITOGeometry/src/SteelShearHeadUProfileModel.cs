/*
 * U-profile shear-head section whose seven constructor values are read as millimetres and fixed
 * afterwards, with two further values derived from the height.
 */
using SellaVia.Measurement;

namespace SOLRITO.Geometry
{
    internal class SteelShearHeadUProfileModel : ISteelShearHeadProfileModel
    {
        public SteelShearHeadUProfileModel(double h, double b, double s, double t, double r1, double r2, double h1)
        {
            H = Linear.Create(h, Linear.mm);
            B = Linear.Create(b, Linear.mm);
            S = Linear.Create(s, Linear.mm);
            T = Linear.Create(t, Linear.mm);
            R1 = Linear.Create(r1, Linear.mm);
            R2 = Linear.Create(r2, Linear.mm);
            H1 = Linear.Create(h1, Linear.mm);

        }
        public Linear H { get; private set; }

        public Linear B { get; private set; }

        public Linear S { get; private set; }

        public Linear T { get; private set; }

        public Linear R1 { get; private set; }

        public Linear R2 { get; private set; }

        public Linear H1 { get; private set; }

        public Linear B1
        {
            get
            {
                // Up to 300 mm height B1 is half of B, above it half of B minus S: H = 320, B =
                // 100, S = 14 gives B1 = (100 - 14) / 2 = 43 mm.
                return H.Value(Linear.mm) <= 300 ?  B / 2 : (B - S) /2;
            }
        }

        public double Alfa 
        {
            get
            {
                // Uses the same 300 mm height threshold as B1: 8 at or below it, 5 above.
                return H.Value(Linear.mm) <= 300 ? 8 : 5;
            }
        }
    }
}
