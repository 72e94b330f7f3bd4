/*
 * Holds the fixed dimension tables used to draw shear heads. SteelShearHeadProfile stores a head's
 * main lengths as Linear values in millimetres plus two constant lengths, and a string-keyed
 * dictionary lists the named HN heads. SteelShearHeadUProfile stores the dimensions of a U section
 * and derives B1 and Alfa from its height. Its dictionary is keyed by height in millimetres, which
 * is the key the 3D factory looks up. No value can be changed after construction.
 */
using System;
using System.Collections.Generic;
using SellaVia.Measurement;
using SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.Graphic3D
{
    internal class SteelShearHeadProfile
    {
        /// <summary>
        /// Runs first through constructor chaining, so D1 (5 cm) and D2 (2 cm) are the same for
        /// every profile.
        /// </summary>
        private SteelShearHeadProfile()
        {
            D1 = Linear.Create(5, Linear.cm);
            D2 = Linear.Create(2, Linear.cm);
        }
        /// <summary>
        /// The parameter order a, e, h, x, b, s is what the dictionary entries and the factory call
        /// rely on.
        /// </summary>
        public SteelShearHeadProfile(string name, ESteelShearHeadType type, double a, double e, double h, double x, double b, double s) : this()
        {
            Name = name;
            A = Linear.Create(a, Linear.mm);
            E = Linear.Create(e, Linear.mm);
            H = Linear.Create(h, Linear.mm);
            X = Linear.Create(x, Linear.mm);
            B = Linear.Create(b, Linear.mm);
            S = Linear.Create(s, Linear.mm);
        }
        /// <summary>
        /// Overload without b; it chains to the full constructor with B set to zero.
        /// </summary>
        public SteelShearHeadProfile(string name, ESteelShearHeadType type, double a, double e, double h, double x, double s) : this(name, type, a, e, h, x, 0, s) { }

        public string Name { get; private set; }
        public ESteelShearHeadType Type { get; private set; }
        public Linear A { get; private set; }
        public Linear E { get; private set; }
        public Linear H { get; private set; }
        public Linear X { get; private set; }
        public Linear B { get; private set; }
        public Linear S { get; private set; }
        public Linear D1 { get; private set; }
        public Linear D2 { get; private set; }
    }

    /// <summary>
    /// Keys repeat the profile name; Add throws on a duplicate key, so a new entry needs a name not
    /// yet listed.
    /// </summary>
    internal class SteelShearHeadProfileDictionary : Dictionary<string, SteelShearHeadProfile>
    {
        /// <summary>
        /// Arguments per entry are a, e, h, x, b, s in millimetres; each h (180 to 400) is also a
        /// key of SteelShearHeadUProfileDictionary, so the factory finds a U profile for every
        /// listed head.
        /// </summary>
        public SteelShearHeadProfileDictionary() : base()
        {
            //add hn profiles
            Add("HN82-C35", new SteelShearHeadProfile("HN82-C35", ESteelShearHeadType.hdbHN, 820, 680, 180, 753, 150, 200));
            Add("HN83-C40", new SteelShearHeadProfile("HN83-C40", ESteelShearHeadType.hdbHN, 830, 680, 200, 759, 150, 200));
            Add("HN92-T45", new SteelShearHeadProfile("HN92-T45", ESteelShearHeadType.hdbHN, 920, 760, 220, 844, 150, 200));
            Add("HN102-T50", new SteelShearHeadProfile("HN102-T50", ESteelShearHeadType.hdbHN, 1020, 850, 240, 939, 200, 250));
            Add("HN103-T55", new SteelShearHeadProfile("HN103-T55", ESteelShearHeadType.hdbHN, 1030, 850, 260, 944, 200, 250));
            Add("HN114-T60", new SteelShearHeadProfile("HN114-T60", ESteelShearHeadType.hdbHN, 1140, 950, 280, 1049, 200, 250));
            Add("HN122-T65", new SteelShearHeadProfile("HN122-T65", ESteelShearHeadType.hdbHN, 1220, 1020, 300, 1124, 200, 300));
            Add("HN122-K70", new SteelShearHeadProfile("HN122-K70", ESteelShearHeadType.hdbHN, 1220, 1020, 320, 1124, 200, 300));
            Add("HN132-K75", new SteelShearHeadProfile("HN132-K75", ESteelShearHeadType.hdbHN, 1320, 1120, 350, 1224, 200, 300));
            Add("HN146-K85", new SteelShearHeadProfile("HN146-K85", ESteelShearHeadType.hdbHN, 1460, 1240, 400, 1354, 200, 300));
        }
    }

    internal class SteelShearHeadUProfile
    {
        /// <summary>
        /// All arguments are millimetres and are wrapped unchanged as Linear values.
        /// </summary>
        public SteelShearHeadUProfile(double h, double b, double s, double t, double r1, double r2, double h1)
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
        /// <summary>
        /// Switches at H = 300 mm inclusive: up to 300 it is half the width, above it half of the
        /// width minus S. Key 300 gives 100 / 2 = 50 mm; key 320 gives (100 - 14) / 2 = 43 mm.
        /// </summary>
        public Linear B1
        {
            get
            {
                if (H.get_Value(Linear.mm) <= 300)
                {
                    return B / 2;
                }
                else
                {
                    return (B - S) / 2;
                }
            }
        }
        /// <summary>
        /// Uses the same 300 mm boundary as B1: 8 for heights up to 300, 5 above.
        /// </summary>
        public double Alfa
        {
            get
            {
                if (H.get_Value(Linear.mm) <= 300)
                {
                    return 8;
                }
                else
                {
                    return 5;
                }
            }
        }
    }

    internal class SteelShearHeadUProfileDictionary : Dictionary<int, SteelShearHeadUProfile>
    {
        /// <summary>
        /// Each key equals the entry's H in millimetres; keys step by 20 up to 320, then 350, 380
        /// and 400, so heights in between have no entry.
        /// </summary>
        public SteelShearHeadUProfileDictionary() : base()
        {
            Add(100, new SteelShearHeadUProfile(100, 50, 6, 8.5, 8.5, 4.5, 64));
            Add(120, new SteelShearHeadUProfile(120, 55, 7, 9, 9, 4.5, 82));
            Add(140, new SteelShearHeadUProfile(140, 60, 7, 10, 10, 5, 97));
            Add(160, new SteelShearHeadUProfile(160, 65, 7.5, 10.5, 10.5, 5.5, 116));
            Add(180, new SteelShearHeadUProfile(180, 70, 8, 11, 11, 5.5, 133));
            Add(200, new SteelShearHeadUProfile(200, 75, 8.5, 11.5, 11.5, 6, 151));
            Add(220, new SteelShearHeadUProfile(220, 80, 9, 12.5, 12.5, 6.5, 166));
            Add(240, new SteelShearHeadUProfile(240, 85, 9.5, 13, 13, 6.5, 185));
            Add(260, new SteelShearHeadUProfile(260, 90, 10, 14, 14, 7, 201));
            Add(280, new SteelShearHeadUProfile(280, 95, 10, 15, 15, 7.5, 216));
            Add(300, new SteelShearHeadUProfile(300, 100, 10, 16, 16, 8, 232));
            Add(320, new SteelShearHeadUProfile(320, 100, 14, 17.5, 17.5, 8.75, 247));
            Add(350, new SteelShearHeadUProfile(350, 100, 14, 16, 16, 8, 283));
            Add(380, new SteelShearHeadUProfile(380, 102, 13.5, 16, 16, 8, 313));
            Add(400, new SteelShearHeadUProfile(400, 110, 14, 18, 18, 9, 325));
        }

        
    }
}
