/*
 * Derives the drawable slab and support of a position from its stored geometry. VirtualObject
 * caches the position's slab and column and answers which unit cases enable the C and E sides.
 * VirtualPosition creates a VirtualSlab and a VirtualSupport once, re-points them on refresh and
 * links each to the other. VirtualSlab then computes its plan size from the slab's dm and the
 * column sizes by unit case, decides which sides are open, and turns the position's openings into
 * polygon outlines placed relative to the linked column. Lengths follow LinearUnit except Y and
 * the openings, which are read in metres.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Petzold.Media3D;
using System.Windows.Media.Media3D;
using System.Windows.Media;
using SellaVia.Measurement;

namespace SOLRITO.Graphic3D
{
    public abstract class VirtualObject
    {
        /// <summary>
        /// Defaults to metres; the cached slab and column are read from position.Geometry, so
        /// position and its Geometry must not be null.
        /// </summary>
        protected VirtualObject(HDBPosition position)
        {
            LinearUnit = Linear.m;
            init(position);
        }
        protected VirtualObject(HDBPosition position, MeasurementUnit<Linear> linearUnit)
        {
            LinearUnit = linearUnit;
            init(position);
        }
        /// <summary>
        /// Unit in which VirtualSlab returns X, Z and the single-foundation sizes.
        /// </summary>
        protected MeasurementUnit<Linear> LinearUnit { get; private set; }
        protected HDBPosition m_position;
        protected Slab m_slab;
        protected Column m_column;

        /// <summary>
        /// True for unit cases 3, 4 and 6 to 9; VirtualSlab uses it to close the left and right
        /// sides when the column sits on those edges.
        /// </summary>
        protected bool EnableC
        {
            get
            {
                return (m_position.Common.UnitCase == 3 || m_position.Common.UnitCase == 4
                    || m_position.Common.UnitCase == 6 || m_position.Common.UnitCase == 7
                    || m_position.Common.UnitCase == 8 || m_position.Common.UnitCase == 9);
            }
        }
        /// <summary>
        /// True for unit cases 2, 4 and 6 to 9; it governs the front and rear sides the same way.
        /// </summary>
        protected bool EnableE
        {
            get
            {
                return (m_position.Common.UnitCase == 2 || m_position.Common.UnitCase == 4
                    || m_position.Common.UnitCase == 6 || m_position.Common.UnitCase == 7
                    || m_position.Common.UnitCase == 8 || m_position.Common.UnitCase == 9);
            }
        }
        /// <summary>
        /// Write-only; assigning re-reads slab and column from the new position, so the getters see
        /// the new geometry at once.
        /// </summary>
        public HDBPosition Position
        {
            set
            {
                init(value);
            }
        }

        private void init(HDBPosition position)
        {
            m_position = position;
            m_slab = position.Geometry.Slab;
            m_column = position.Geometry.Column;
        }
    }

    /// <summary>
    /// Owns the slab and support pair for one position; Case mirrors the position's unit case.
    /// </summary>
    public class VirtualPosition : IGeometry
    {
        public VirtualPosition(HDBPosition position)
        {
            Position = position;
            init();
        }
        public VirtualPosition(HDBPosition position, MeasurementUnit<Linear> linearUnit)
        {
            Position = position;
            LinearUnit = linearUnit;
            init();
        }
        public int Case { get { return Position.Common.UnitCase; } }
        public HDBPosition Position { get; private set; }
        public IVirtualSlab VirtualSlab { get; private set; }
        public IVirtualSupport VirtualSupport { get; private set; }
        public MeasurementUnit<Linear> LinearUnit { get; private set; }
        /// <summary>
        /// Call after the position's data changes; existing objects are reused and only re-pointed,
        /// so callers holding VirtualSlab or VirtualSupport keep the same instances.
        /// </summary>
        public void refresh()
        {
            init();
        }
        private void init()
        {
            // With no position nothing is built and both properties stay null.
            if (Position != null)
            {
                if (VirtualSlab == null)
                    VirtualSlab = new VirtualSlab(Position, LinearUnit);
                else
                    VirtualSlab.Position = Position;
                if (VirtualSupport == null)
                    VirtualSupport = new VirtualSupport(Position, LinearUnit);
                else
                    VirtualSupport.Position = Position;
                // The cross-links are set on every call; VirtualSlab.Openings needs Column to
                // shift opening centres.
                VirtualSlab.Column = VirtualSupport;
                VirtualSupport.Slab = VirtualSlab;
            }
        }
    }

    public class VirtualSlab : VirtualObject, IVirtualSlab
    {
        public VirtualSlab(HDBPosition position) : base(position)
        { }
        public VirtualSlab(HDBPosition position, MeasurementUnit<Linear> linearUnit) : base(position, linearUnit) { }

        /// <summary>
        /// Plan length along x: most cases add six dm on each side of the column (12 dm + a) or six
        /// dm on one side plus the adjacent sizes. Example, case 1 with dm = 0.2 m and a = 0.4 m:
        /// 0.2 * 12 + 0.4 = 2.8 m. Unlisted cases return 0.
        /// </summary>
        public double X
        {
            get
            {
                // Single foundations take their own length and ignore the unit case.
                if (m_slab.SlabType == SlabTyp.SingleFoundation)
                {
                    return m_slab.SingleFoundationLX.get_Value(LinearUnit);
                }
                switch (m_position.Common.UnitCase)
                {
                    case 1:
                    case 2:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit);
                    case 3:
                    case 4:
                        return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit) + m_column.get_c(LinearUnit);
                    case 5:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit);
                    case 6:
                        // In case 6 the column's edge state chooses between the two-sided form and
                        // the one-sided form plus e; Z makes the opposite choice.
                        if (m_column.IsEdgeUp || m_column.IsEdgeDown)
                            return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit);
                        else
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit) + m_column.get_e(LinearUnit);
                    case 7:
                        return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit) + m_column.get_c(LinearUnit);
                    case 8:
                        // Case 8 takes the larger of a and the indexer value m_column[LinearUnit],
                        // so X and Z are equal in this case.
                        return m_slab.dm.get_Value(LinearUnit) * 6 + Math.Max(m_column.get_a(LinearUnit), m_column[LinearUnit]);
                    case 9:
                        if (m_column.IsEdgeLeft || m_column.IsEdgeRight)
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column[LinearUnit];
                        else
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit);
                    // Case 10 adds the indexer value only when a is larger: dm = 0.2, a = 0.5 and
                    // indexer 0.3 give 2.4 + 0.5 + 0.3 = 3.2; Z for the same sizes gives 2.4 + 0.3
                    // + 0 = 2.7.
                    case 10:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit) +
                            (m_column.get_a(LinearUnit) > m_column[LinearUnit] ? m_column[LinearUnit] : 0);
                    default:
                        return 0;
                }
            }
        }
        /// <summary>
        /// Slab thickness h, always read in metres whatever LinearUnit is; 0 when no slab is
        /// cached.
        /// </summary>
        public double Y
        {
            get
            {
                double dm = 0;
                if (m_slab != null)
                {
                    dm = dm + m_slab.h.get_Value(Linear.m);
                }

                return dm;
            }
        }
        /// <summary>
        /// Plan length along z, built like X but mostly from the indexer value m_column[LinearUnit]
        /// and e; case 7 still uses a, and cases 5 and 8 give the same value as X.
        /// </summary>
        public double Z
        {
            get
            {
                if (m_slab.SlabType == SlabTyp.SingleFoundation)
                {
                    return m_slab.SingleFoundationLY.get_Value(LinearUnit);
                }

                switch (m_position.Common.UnitCase)
                {
                    case 1:
                    case 3:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column[LinearUnit];
                    case 2:
                    case 4:
                        return m_slab.dm.get_Value(LinearUnit) * 6 + m_column[LinearUnit] + m_column.get_e(LinearUnit);
                    case 5:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit);
                    case 6:
                        if (m_column.IsEdgeUp || m_column.IsEdgeDown)
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit) + m_column.get_e(LinearUnit);
                        else
                            return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column.get_a(LinearUnit);
                    case 7:
                        return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit) + m_column.get_e(LinearUnit);
                    case 8:
                        return m_slab.dm.get_Value(LinearUnit) * 6 + Math.Max(m_column.get_a(LinearUnit), m_column[LinearUnit]);
                    case 9:
                        if (m_column.IsEdgeLeft || m_column.IsEdgeRight)
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column.get_a(LinearUnit);
                        else
                            return m_slab.dm.get_Value(LinearUnit) * 6 + m_column[LinearUnit];
                    case 10:
                        return m_slab.dm.get_Value(LinearUnit) * 6 * 2 + m_column[LinearUnit] +
                            (m_column[LinearUnit] > m_column.get_a(LinearUnit) ? m_column.get_a(LinearUnit) : 0);
                    default:
                        return 0;
                }
            }
        }
        public bool BottomOpen
        {
            get { return false; }
        }
        /// <summary>
        /// A side is open unless the slab is a single foundation or the column sits on that edge in a
        /// case that allows it. Single foundations close every side.
        /// </summary>
        public bool FrontOpen
        {
            // Front and rear close only when EnableE holds and the column is on the lower or upper
            // edge; left and right use EnableC with the left or right edge.
            get { return m_slab.SlabType != SlabTyp.SingleFoundation && !(m_column.IsEdgeDown && EnableE); }
        }
        public bool LeftOpen
        {
            get { return m_slab.SlabType != SlabTyp.SingleFoundation && !(m_column.IsEdgeLeft && EnableC); }
        }
        public bool RearOpen
        {
            get { return m_slab.SlabType != SlabTyp.SingleFoundation && !(m_column.IsEdgeUp && EnableE); }
        }
        public bool RightOpen
        {
            get { return m_slab.SlabType != SlabTyp.SingleFoundation && !(m_column.IsEdgeRight && EnableC); }
        }
        public bool TopOpen
        {
            get { return false; }
        }
        /// <summary>
        /// Count of the position's openings, including any that Openings later skips.
        /// </summary>
        public int OpeningsCount
        {
            get { return m_position.Geometry.OpeningsList.Count; }
        }
        /// <summary>
        /// Builds one outline per opening in metres, with y negated. An opening whose xs and ys are
        /// both zero gets no outline, so the list can be shorter than OpeningsCount.
        /// </summary>
        public List<List<SellaVia.Math.PointD>> Openings
        {
            get
            {
                List<List<SellaVia.Math.PointD>> Result = new List<List<SellaVia.Math.PointD>>();
                for (int i = 0; i < OpeningsCount; i++)
                {
                    List<SellaVia.Math.PointD> Item = new List<SellaVia.Math.PointD>();
                    double dx = m_position.Geometry.OpeningsList[i].get_dx(Linear.m);
                    double dy = m_position.Geometry.OpeningsList[i].get_dy(Linear.m);
                    double xs = m_position.Geometry.OpeningsList[i].get_xs(Linear.m);
                    double ys = -m_position.Geometry.OpeningsList[i].get_ys(Linear.m);
                    if (xs != 0 || ys != 0)
                    {
                        // With a linked column the centre shifts by half the difference between
                        // column and slab size plus the column's translation: column X 0.4, slab X
                        // 2.8 and TranslationX 0 give xs + (0.4 - 2.8) / 2 = xs - 1.2. Case 9 with
                        // a 90 degree rotation swaps the column's X and Z; case 8 uses their
                        // larger value.
                        if (m_vColumn != null)
                        {
                            if (m_position.Common.UnitCase == 9 && m_vColumn.RotationY == 90)
                            {
                                xs = xs + ((m_vColumn.Z - X) / 2 + m_vColumn.TranslationX);
                                ys = ys + ((m_vColumn.X - Z) / 2 + m_vColumn.TranslationZ);
                            }
                            else if (m_position.Common.UnitCase == 8)
                            {
                                xs = xs + ((Math.Max(m_vColumn.X, m_vColumn.Z) - X) / 2 + m_vColumn.TranslationX);
                                ys = ys + ((Math.Max(m_vColumn.X, m_vColumn.Z) - Z) / 2 + m_vColumn.TranslationZ);
                            }
                            else
                            {
                                xs = xs + ((m_vColumn.X - X) / 2 + m_vColumn.TranslationX);
                                ys = ys + ((m_vColumn.Z - Z) / 2 + m_vColumn.TranslationZ);
                            }
                        }
                        // A dy of zero marks a round opening of diameter dx, drawn as 48 points
                        // with the angle falling from 47/48 of a turn to 0; otherwise a dx by dy
                        // rectangle is drawn top-left, top-right, bottom-right, bottom-left, the
                        // same turning sense as the circle.
                        if (dy == 0)
                        {
                            double Radius = dx / 2;
                            for (int j = 47; j >= 0; j--)
                            {
                                double angle = (double)j / 48 * 2 * Math.PI;
                                Item.Add(new SellaVia.Math.PointD(xs + Radius * Math.Cos(angle), ys + Radius * Math.Sin(angle)));
                            }
                        }
                        else
                        {
                            Item.Add(new SellaVia.Math.PointD(-dx / 2 + xs, dy / 2 + ys));
                            Item.Add(new SellaVia.Math.PointD(dx / 2 + xs, dy / 2 + ys));
                            Item.Add(new SellaVia.Math.PointD(dx / 2 + xs, -dy / 2 + ys));
                            Item.Add(new SellaVia.Math.PointD(-dx / 2 + xs, -dy / 2 + ys));
                        }
                        Result.Add(Item);
                    }
                }
                return Result;
            }
        }

        /// <summary>
        /// Set by VirtualPosition; while it is null, Openings leaves opening centres unshifted.
        /// </summary>
        private IVirtualSupport m_vColumn = null;
        public IVirtualSupport Column
        {
            get { return m_vColumn; }
            set { m_vColumn = value; }
        }
        const int m_dmMultiplicator = 6;
        /// <summary>
        /// Column c angle in degrees for unit cases 3, 4 and 7; 0 for every other case.
        /// </summary>
        public double AngleC
        {
            get
            {
                int _case = m_position.Common.UnitCase;
                if (_case >= 3 && _case <= 4 || _case == 7)
                    return m_position.Geometry.Column.get_c_Angle(Degree.DEG);
                return 0;
            }
        }
        /// <summary>
        /// Column e angle in degrees for unit cases 2, 4, 6 and 7; 0 otherwise.
        /// </summary>
        public double AngleE
        {
            get
            {
                int _case = m_position.Common.UnitCase;
                if (_case == 2 || _case == 4 || _case == 6 || _case == 7)
                    return m_position.Geometry.Column.get_e_Angle(Degree.DEG);
                return 0;
            }
        }

        private bool isRSupport() { return m_position.Common.UnitCase == 5 || m_position.Common.UnitCase == 6 || m_position.Common.UnitCase == 7; }
    }
}
