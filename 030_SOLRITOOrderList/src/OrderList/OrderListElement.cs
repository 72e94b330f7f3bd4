/*
 * Represents one row of an order list and derives the accessories for it from the linked
 * HDBPosition. The constructor stores the row data, then calls GetAccessories. That method chooses
 * clamping brackets or spacers from the position's placing and Art, and parses sizes and counts
 * from the marking string. Count is the only writable value. Setting it runs UpdateAccessoryCount,
 * which recomputes spacers and brackets with the same helpers used at construction. Markings that
 * do not fit the expected layout make the parse steps throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.OrderList.OrderList
{
    class OrderListElement : IOrderListElement
    {
        #region private fields

        private int _no = 0;
        private string _position = "";
        private string m_designCode = string.Empty;
        private int _count = 0;
        private string _marking = "";
        /// <summary>
        /// Set to 1 by the constructor and never changed in this class.
        /// </summary>
        private int _combinationsPerPosition = 0;
        /// <summary>
        /// Position this element was built from. GetAccessories reads its Arrangement and Geometry,
        /// so it must be non-null unless the marking contains FDB.
        /// </summary>
        private HDBPosition _hdbPos = null;
        private List<IAccessory> _accessories = null;
        /// <summary>
        /// Set only in the LANLADEX_RISS_31 branch. It makes UpdateAccessoryCount use
        /// GetRISSSpacerCount instead of GetHDBSpacerCount.
        /// </summary>
        bool isRISS = false;
        bool isSteelShearHead = false;
        #endregion

        #region Constructor

        public OrderListElement(int no, string position, string designCode, int count, string marking, HDBPosition hdbPos, bool isSteelShearHead)
        {
            _no = no;
            _position = position;
            m_designCode = designCode;
            _count = count;
            _marking = marking;
            _combinationsPerPosition = 1;
            _hdbPos = hdbPos;
            this.isSteelShearHead = isSteelShearHead;
            // Runs last because it reads _marking, _count, _hdbPos and isSteelShearHead, which
            // must already be set.
            GetAccessories();
        }

        #endregion

        #region Public Members

        public int Count
        {
            get { return _count; }
            set
            {
                // Re-derives the accessory counts so that they stay in step with the new piece
                // count.
                _count = value;
                UpdateAccessoryCount();
            }
        }

        public string Marking
        {
            get { return _marking; }
        }

        public string Position
        {
            get { return _position; }
        }

        public string DesignCode
        {
            get { return m_designCode; }
        }

        public List<IAccessory> Accessories
        {
            get { return _accessories; }
        }

        public int No
        {
            get { return _no; }
        }

        public int CombinationsPerPosition
        {
            get { return _combinationsPerPosition; }
        }

        #endregion

        #region Private Members

        private void GetAccessories()
        {
            // A new list is created on every call; a marking containing FDB returns it empty, so
            // that element has no accessories.
            _accessories = new List<IAccessory>();

            // Lattendeckenverbundelement
            if (_marking.Contains("FDB"))
                return;

            // Ortbetonelement
            // Ziegeldecke
            // Verlorene Schalung
            // Stahldecke (L 038)
            if (_hdbPos.Arrangement.Combinations.Site.ToString() == default(EElementPlacing).ToString())
            {
                // This branch is taken when the placing name equals the name of EElementPlacing's
                // default value. It adds clamping brackets for HDB and BSE; ZDB and unlisted kinds
                // get nothing.
                switch (_hdbPos.Arrangement.Art)
                {
                    case HDBArt.HDB:
                        _accessories.Add(new Accessories.AccessoryClampingBracket("HDB-KLEMM", GetHDBClampingBracketCount()));
                        break;
                    // Sonderdecke
                    case HDBArt.Special:
                        {
                            if (isSteelShearHead)
                            {
                                // A shear head dimension above 1 mm adds an info text rather than
                                // a counted accessory. UpdateAccessoryCount leaves it untouched
                                // because it is neither a spacer nor a bracket.
                                if (_hdbPos.StealShearHead[Linear.mm] > 1)
                                    _accessories.Add(new Accessories.AccessoryInfoText(
                                        Properties.Resources.ProvidedSpacer));
                            }
                            else
                            {
                                if (_hdbPos.RailList != null)
                                {
                                    // Klemmstrecker verbinden
                                    _accessories.Add(
                                        new Accessories.AccessoryClampingBracket("HDB-KLEMM", GetHDBClampingBracketCount()));
                                }
                            }
                            break;
                        }
                    // Beton-Stahlelement
                    case HDBArt.BSE:
                        {
                            _accessories.Add(new Accessories.AccessoryClampingBracket("HDB-KLEMM", GetHDBClampingBracketCount()));
                        }
                        break;
                    // Ziegeldecke mit Betonüberzug - Leichtbetonbänder
                    case HDBArt.ZDB:
                    default:
                        break;
                }
            }

            // Abstandhalter zw. den Elementen
            else
            {
                // Stays empty when no cover or size case below matches, and the spacer is then
                // still added with an empty marking.
                string s = "";

                switch (_hdbPos.Arrangement.Art)
                {
                    case HDBArt.RISS:
                        {
                            // The cover is rounded to whole millimetres. A cover of 15 or 20 picks
                            // a spacer from the size in the marking; 25 or 30 uses the plain 3126-
                            // form.
                            byte cu = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));

                            if (cu == 15 || cu == 20)
                            {
                                // Characters 3 and 4 of the marking give the size. For example,
                                // size 20 with cover 15 yields 3126-40-15-15. A marking shorter
                                // than five characters, or with non-digits there, throws.
                                int i = Int16.Parse(_marking.Substring(3, 2));

                                switch (i)
                                {
                                    case 10:
                                        s = string.Format("3126-30-10-{0}", cu);
                                        break;
                                    case 14:
                                        s = string.Format("3126-30-10-{0}", cu);
                                        break;
                                    case 20:
                                        s = string.Format("3126-40-15-{0}", cu);
                                        break;
                                    case 24:
                                        s = string.Format("3126-60-15-{0}", cu);
                                        break;
                                }
                            }

                            else
                            {
                                // The unrounded cover value is formatted, so a cover of 25 mm
                                // gives 3126-25.
                                byte bestelllaenge = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                if (bestelllaenge == 25 || bestelllaenge == 30)
                                {
                                    s = string.Format("3126-{0}", _hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                }
                            }
                            // Always two spacers per piece here; UpdateAccessoryCount keeps this
                            // rule for this case.
                            int ss = 2 * _count;
                            _accessories.Add(new Accessories.AccessorySpacer(s, ss));
                        }
                        break;
                    case HDBArt.RSS:
                        {
                            // Same cover rule as RISS, but a different size table: 14 and 16 map
                            // to the 40-15 spacer, and 20 and 25 map to the 60-15 spacer.
                            byte cu = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));

                            if (cu == 15 || cu == 20)
                            {
                                int i = Int16.Parse(_marking.Substring(3, 2));

                                switch (i)
                                {
                                    case 10:
                                        s = string.Format("3126-30-10-{0}", cu);
                                        break;
                                    case 14:
                                    case 16:
                                        s = string.Format("3126-40-15-{0}", cu);
                                        break;
                                    case 20:
                                    case 25:
                                        s = string.Format("3126-60-15-{0}", cu);
                                        break;
                                }
                            }
                            else
                            {
                                byte bestelllaenge = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                if (bestelllaenge == 25 || bestelllaenge == 30)
                                {
                                    s = string.Format("3126-{0}", _hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                }
                            }
                            // Two per piece, matching the RISS and RSS rule that
                            // UpdateAccessoryCount applies.
                            int ss = 2 * _count;
                            _accessories.Add(new Accessories.AccessorySpacer(s, ss));
                        }
                        break;
                    case HDBArt.LANLADEX_RISS_31:
                        {
                            byte cu = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));

                            if (cu == 15 || cu == 20)
                            {
                                // Here the size comes from characters 1 and 2 of the marking; for
                                // example, 18 with cover 20 gives 3126-40-15-20.
                                int i = Int16.Parse(_marking.Substring(1, 2));

                                switch (i)
                                {
                                    case 14:
                                    case 18:
                                    case 20:
                                        s = string.Format("3126-40-15-{0}", cu);
                                        break;
                                    case 24:
                                        s = string.Format("3126-60-15-{0}", cu);
                                        break;
                                }
                            }

                            else
                            {
                                byte bestelllaenge = (byte)System.Math.Round(_hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                if (bestelllaenge == 25 || bestelllaenge == 30)
                                {
                                    s = string.Format("3126-{0}", _hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                }
                            }
                            // Later count changes recompute this spacer with GetRISSSpacerCount.
                            isRISS = true;
                            _accessories.Add(new Accessories.AccessorySpacer(s, GetRISSSpacerCount()));
                        }
                        break;
                    case HDBArt.HDB:
                    // Beton-Stahlelement
                    case HDBArt.BSE:
                        {
                            // The marking embeds the unrounded cover in millimetres; for example,
                            // a 30 mm cover gives HDB ABST-30.
                            s = string.Format("HDB ABST-{0}", _hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                            _accessories.Add(new Accessories.AccessorySpacer(s, GetHDBSpacerCount()));
                        }
                        break;
                    // Sonderdecke
                    case HDBArt.Special:
                        {
                            // A steel shear head gets no spacer. Without one, a spacer is added
                            // only when a rail list exists.
                            if (isSteelShearHead)
                            { }
                            else
                            {
                                if (_hdbPos.RailList != null)
                                {
                                    s = string.Format("HDB ABST-{0}", _hdbPos.Geometry.Slab.Cu.Value(Linear.mm));
                                    _accessories.Add(new Accessories.AccessorySpacer(s, GetHDBSpacerCount()));
                                }
                            }
                            break;
                        }
                    // Ziegeldecke
                    case HDBArt.ZD:
                    // Ziegeldecke mit Betonüberzug - Leichtbetonbänder
                    case HDBArt.ZDB:
                    default:
                        break;
                }
            }
        }

        private int GetHDBSpacerCount()
        {
            // Defaults to two per piece. The marking is split on '-'. When the number before '/'
            // in the size segment is 20 or more, the number before '/' in the next segment becomes
            // the count per piece. A marking containing HDB-S has one extra leading segment, so
            // the indexes shift by one. Example: A-25/1-4/2 with count 3 gives 25 ≥ 20, then 4 × 3
            // = 12; A-16/1-4/2 gives 2 × 3 = 6. A segment without '/' makes Substring throw.
            int hdbSpacerCount = 2 * _count;

            string[] properties = _marking.Split(new char[] {'-'});

            if (!_marking.Contains("HDB-S"))
            {
                if (Int32.Parse(properties[1].Substring(0, properties[1].IndexOf("/"))) >= 20)
                    hdbSpacerCount = Int32.Parse(properties[2].Substring(0, properties[2].IndexOf("/"))) * _count;
            }
            else
            {
                if (Int32.Parse(properties[2].Substring(0, properties[2].IndexOf("/"))) >= 20)
                    hdbSpacerCount = Int32.Parse(properties[3].Substring(0, properties[3].IndexOf("/"))) * _count;
            }

            return hdbSpacerCount;
        }

        private int GetRISSSpacerCount()
        {
            // Every 'D' is stripped from the first '-' segment, which is then read as a number. At
            // 20 or more, the second segment is the count per piece; otherwise the count is two
            // per piece. Example: D24-3 with count 5 gives 15, and D14-3 gives 10.
            int rissSpacerCount = 2 * _count;

            string[] properties = _marking.Split(new char[] { '-' });

            if (Int32.Parse(properties[0].Replace("D","")) >= 20)
                rissSpacerCount = Int32.Parse(properties[1]) * _count;

            return rissSpacerCount;
        }

        private int GetHDBClampingBracketCount()
        {
            // One and a half brackets per piece, truncated and then reduced to an even number.
            // Count 5 gives 7.5 → 7 → 6, count 4 gives 6, and count 1 gives 0.
            var klemmstreckerCount = (int)(_count * 1.5);

            if (klemmstreckerCount % 2 == 1)
                klemmstreckerCount = klemmstreckerCount - 1;

            return klemmstreckerCount;
        }

        private void UpdateAccessoryCount()
        {
            foreach (IAccessory accessory in _accessories)
            {
                // Types are compared exactly, so only spacers and clamping brackets are updated,
                // and other accessories keep their values.
                if (accessory.GetType() == typeof(Accessories.AccessorySpacer))
                {
                    // RISS and RSS stay at two per piece. For other kinds, the isRISS flag picks
                    // which helper recomputes the spacer.
                    if (_hdbPos.Arrangement.Art == HDBArt.RISS || _hdbPos.Arrangement.Art == HDBArt.RSS)
                        ((Accessories.AccessorySpacer)accessory).Count = 2 * _count;
                    else if (!isRISS)
                        ((Accessories.AccessorySpacer)accessory).Count = GetHDBSpacerCount();
                    else
                        ((Accessories.AccessorySpacer)accessory).Count = GetRISSSpacerCount();
                }

                // Brackets are recomputed the same way for every Art.
                if (accessory.GetType() == typeof(Accessories.AccessoryClampingBracket))
                    ((Accessories.AccessoryClampingBracket)accessory).Count = GetHDBClampingBracketCount();
            }
        }

        #endregion

        /// <summary>
        /// Liefert den HashCode der "verknüpften" HDBPosition zurück.
        /// </summary>
        public int GetPosHashCode()
        {
            return this._hdbPos.GetHashCode();
        }
    }
}
