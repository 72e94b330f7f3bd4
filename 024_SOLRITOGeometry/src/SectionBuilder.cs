/*
 * Two lookup tables of steel profile dimensions, one for HE-B sections and one for U sections,
 * each keyed by nominal section size. Each constructor fills its table with fixed rows. In every
 * row the key equals the first argument passed to the model, so callers look a profile up by that
 * size. Only the listed sizes exist: reading an absent size such as 330 through the indexer throws
 * KeyNotFoundException, while TryGetValue returns false.
 */
using System.Collections.Generic;
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// 截面HE·B型鋼輪廓尺寸字典
    /// </summary>
    internal class SteelShearHeadHEBProfileDictionary: Dictionary<int, SteelShearHeadHEBProfileModel>
    {
        /// <summary>
        /// Fills the table once per instance. Dictionary.Add throws ArgumentException when a size
        /// is added twice, so keys must stay unique when rows are edited. Sizes run from 100 to 360
        /// in steps of 20, then from 400 to 700 in steps of 50, then 800, 900 and 1000.
        /// </summary>
        public SteelShearHeadHEBProfileDictionary()
        {
            this.Add(100, new SteelShearHeadHEBProfileModel(100, 100, 10, 6, 12));
            this.Add(120, new SteelShearHeadHEBProfileModel(120, 120, 11, 6.5, 12));
            this.Add(140, new SteelShearHeadHEBProfileModel(140, 140, 12, 7, 12));
            this.Add(160, new SteelShearHeadHEBProfileModel(160, 160, 13, 8, 15));
            this.Add(180, new SteelShearHeadHEBProfileModel(180, 180, 14, 8.5, 15));
            this.Add(200, new SteelShearHeadHEBProfileModel(200, 200, 15, 9, 18));
            this.Add(220, new SteelShearHeadHEBProfileModel(220, 220, 16, 9.5, 18));
            this.Add(240, new SteelShearHeadHEBProfileModel(240, 240, 17, 10, 21));
            this.Add(260, new SteelShearHeadHEBProfileModel(260, 260, 17.5, 10, 24));
            this.Add(280, new SteelShearHeadHEBProfileModel(280, 280, 18, 10.5, 24));
            this.Add(300, new SteelShearHeadHEBProfileModel(300, 300, 19, 11, 27));
            // From size 320 on, the second argument stays at 300 while the first keeps growing, so
            // for these larger sections the two values differ.
            this.Add(320, new SteelShearHeadHEBProfileModel(320, 300, 20.5, 11.5, 27));
            this.Add(340, new SteelShearHeadHEBProfileModel(340, 300, 21.5, 12, 27));
            this.Add(360, new SteelShearHeadHEBProfileModel(360, 300, 22.5, 12.5, 27));
            this.Add(400, new SteelShearHeadHEBProfileModel(400, 300, 24, 13.5, 27));
            this.Add(450, new SteelShearHeadHEBProfileModel(450, 300, 26, 14, 27));
            this.Add(500, new SteelShearHeadHEBProfileModel(500, 300, 28, 14.5, 27));
            this.Add(550, new SteelShearHeadHEBProfileModel(550, 300, 29, 15, 27));
            this.Add(600, new SteelShearHeadHEBProfileModel(600, 300, 30, 15.5, 27));
            this.Add(650, new SteelShearHeadHEBProfileModel(650, 300, 31, 16, 27));
            this.Add(700, new SteelShearHeadHEBProfileModel(700, 300, 32, 17, 27));
            this.Add(800, new SteelShearHeadHEBProfileModel(800, 300, 33, 17.5, 30));
            this.Add(900, new SteelShearHeadHEBProfileModel(900, 300, 35, 18.5, 30));
            this.Add(1000, new SteelShearHeadHEBProfileModel(1000, 300, 36, 19, 30));
        }
    }

    /// <summary>
    /// 截面Ｕ型鋼輪廓尺寸字典
    /// </summary>
    internal class SteelShearHeadUProfileDictionary : Dictionary<int, SteelShearHeadUProfileModel>
    {

        /// <summary>
        /// Uses the same pattern for U sections: keys run from 100 to 300 in steps of 20, then 320,
        /// 350, 380 and 400, and a duplicate key would make construction throw.
        /// </summary>
        public SteelShearHeadUProfileDictionary()
        {
            Add(100, new SteelShearHeadUProfileModel(100, 50, 6, 8.5, 8.5, 4.5, 64));
            Add(120, new SteelShearHeadUProfileModel(120, 55, 7, 9, 9, 4.5, 82));
            Add(140, new SteelShearHeadUProfileModel(140, 60, 7, 10, 10, 5, 97));
            Add(160, new SteelShearHeadUProfileModel(160, 65, 7.5, 10.5, 10.5, 5.5, 116));
            Add(180, new SteelShearHeadUProfileModel(180, 70, 8, 11, 11, 5.5, 133));
            Add(200, new SteelShearHeadUProfileModel(200, 75, 8.5, 11.5, 11.5, 6, 151));
            Add(220, new SteelShearHeadUProfileModel(220, 80, 9, 12.5, 12.5, 6.5, 166));
            Add(240, new SteelShearHeadUProfileModel(240, 85, 9.5, 13, 13, 6.5, 185));
            Add(260, new SteelShearHeadUProfileModel(260, 90, 10, 14, 14, 7, 201));
            Add(280, new SteelShearHeadUProfileModel(280, 95, 10, 15, 15, 7.5, 216));
            Add(300, new SteelShearHeadUProfileModel(300, 100, 10, 16, 16, 8, 232));
            Add(320, new SteelShearHeadUProfileModel(320, 100, 14, 17.5, 17.5, 8.75, 247));
            // The columns do not all grow with the key: size 350 has smaller fourth to sixth
            // values than size 320, so no code may assume they rise with size.
            Add(350, new SteelShearHeadUProfileModel(350, 100, 14, 16, 16, 8, 283));
            Add(380, new SteelShearHeadUProfileModel(380, 102, 13.5, 16, 16, 8, 313));
            Add(400, new SteelShearHeadUProfileModel(400, 110, 14, 18, 18, 9, 325));
        }
    }
}
