/*
 * Computes the size, rotation, placement and shape kind of a support drawn together with a slab.
 * It works these out from the position's unit case, the column's edge flags and dimensions, and
 * the slab assigned through Slab. X and Z come from the column, and Y is a fixed 1.5 m in
 * LinearUnit. The translations either center the support on the slab or offset it from an edge by
 * a column distance, and TranslationY places it above or below the slab according to isTop. Slab
 * must be assigned before the translation properties are read for unit cases that use it.
 */
using Pririra.Graphic3D;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;
using SOLRITO.Project;
using System;
using System.Linq;
using System.Text;

namespace SOLRITO.Graphic3D
{
    public class VirtualSupport : VirtualObject, IVirtualSupport
    {
        IVirtualSlab m_vSlab;
        const int hmMultiplicator = 6;

        public VirtualSupport(HDBPosition position)
            : base(position)
        {

        }
        public VirtualSupport(HDBPosition position, MeasurementUnit<Linear> linearUnit)
            : base(position, linearUnit)
        {

        }
        /// <summary>
        /// Column dimension a in LinearUnit, or 0 when there is no column.
        /// </summary>
        public double X
        {
            get
            {
                if (m_column != null)
                    return m_column.get_a(LinearUnit);
                return 0;
            }
        }
        public double Y
        {
            get
            {
                // Fixed at 1.5 m converted to LinearUnit, whatever the column.
                return MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(1.5, Linear.m, LinearUnit);
            }
        }
        public double Z
        {
            get
            {
                // Edge cases take the column's indexer value as depth; Typ_5, Typ_6 and Typ_7 use
                // get_a, so there Z equals X.
                if (isEdge())
                {
                    if (m_column != null)
                        return m_column[LinearUnit];
                    return 0;
                }
                if (m_column != null)
                    return m_column.get_a(LinearUnit);
                return 0;
            }
        }
        public double RotationX
        {
            get
            {
                // Always 0 for every unit case.
                EUnitCase cmBaseType = (EUnitCase)m_position.Common.UnitCase;
                return 0;
            }
        }
        public double RotationY
        {
            get
            {
                double YRotation = 0;
                // CRF3 picks a quarter turn from the corner the column sits in: left-up 0,
                // left-down 90, right-down 180 and right-up 270; any other flag combination stays
                // 0.
                if (m_position.Common.UnitCase == (int)EUnitCase.CRF3)
                {
                    if (m_column.IsEdgeLeft && m_column.IsEdgeUp)
                        YRotation = 0;
                    else if (m_column.IsEdgeRight && m_column.IsEdgeUp)
                        YRotation = 270;
                    else if (m_column.IsEdgeRight && m_column.IsEdgeDown)
                        YRotation = 180;
                    else if (m_column.IsEdgeLeft && m_column.IsEdgeDown)
                        YRotation = 90;
                }
                else if (m_position.Common.UnitCase == (int)EUnitCase.CRF4)
                {
                    // CRF4 turns a quarter turn for columns on the left or right edge.
                    if (m_column.IsEdgeLeft || m_column.IsEdgeRight)
                        YRotation += 90;
                }
                else if (m_position.Common.UnitCase == (int)EUnitCase.Typ_10)
                {
                    // Typ_10 turns 90 degrees when the depth exceeds the width; for example, X 0.3
                    // and Z 0.5 give 90.
                    YRotation += Z > X ? 90 : 0;
                }

                return YRotation;
            }
        }
        public double RotationZ
        {
            get
            {
                EUnitCase cmBaseType = (EUnitCase)m_position.Common.UnitCase;
                return 0;
            }
        }
        /// <summary>
        /// Offset along the slab's X extent. Centered cases give (slab X - size) / 2, so slab X 4.0
        /// and X 0.4 give 1.8. Edge cases measure get_c or get_e from the left edge, or that
        /// distance back from the slab's far end.
        /// </summary>
        public double TranslationX
        {
            get
            {
                switch ((EUnitCase)m_position.Common.UnitCase)
                {
                    case EUnitCase.Typ_1:
                    case EUnitCase.Typ_2:
                    case EUnitCase.Typ_10: return (m_vSlab.X - X) / 2.0;
                    case EUnitCase.Typ_3:
                    case EUnitCase.Typ_4: if (m_column.IsEdgeLeft) return m_column.get_c(LinearUnit); return m_vSlab.X - X - m_column.get_c(LinearUnit);
                    case EUnitCase.Typ_5: return (m_vSlab.X - Z) / 2.0;
                    case EUnitCase.Typ_6: if ( m_column.IsEdgeLeft) return m_column.get_e(LinearUnit);
                                       if (m_column.IsEdgeRight) return m_vSlab.X - Z - m_column.get_e(LinearUnit); return (m_vSlab.X - Z) / 2.0;
                    case EUnitCase.Typ_7: if (m_column.IsEdgeLeft) return m_column.get_c(LinearUnit); return m_vSlab.X - Z - m_column.get_c(LinearUnit);
                    // CRF3 subtracts the larger of X and Z, whatever the rotation.
                    case EUnitCase.CRF3: if (m_column.IsEdgeLeft) return 0; return m_vSlab.X - System.Math.Max(X,Z);
                    case EUnitCase.CRF4: if (m_column.IsEdgeLeft) return 0; if (m_column.IsEdgeRight) return m_vSlab.X - Z; return (m_vSlab.X - X) / 2.0;

                    default: return 0;
                }
            }
        }
        public double TranslationY
        {
            get
            {
                // Stays 0 when no slab is assigned, so only the penetration shift below applies.
                double total = 0;
                if (m_vSlab != null)
                {
                    // Edge supports are shifted by half of Y: a top support starts at slab Y + Y/2
                    // and a lower one at -Y/2. Other supports start at slab Y or -Y, so with Y =
                    // 1.5 m a lower non-edge support gets -1.5.
                    if (isEdge())
                        total = (isTop() ? m_vSlab.Y + Y / 2.0 : -Y / 2.0);
                    else
                        total = (isTop() ? m_vSlab.Y : -Y);
                }

                // For these design codes, matched ignoring case, the support is moved by the
                // column's penetration depth: down when it is on top, up when it is below.
                if (string.Equals( m_position.Common.DesignCode , "SIA 262" , StringComparison.InvariantCultureIgnoreCase ) ||
                    string.Equals( m_position.Common.DesignCode , "SIA 262 03" , StringComparison.InvariantCultureIgnoreCase ) ||
                    string.Equals( m_position.Common.DesignCode , "EC2SWE" , StringComparison.InvariantCultureIgnoreCase ) ||
                    string.Equals( m_position.Common.DesignCode , "SIA 262:2013" , StringComparison.InvariantCultureIgnoreCase ) ||
                    string.Equals( m_position.Common.DesignCode , "SIA 262:2013 03" , StringComparison.InvariantCultureIgnoreCase ))
                {
                    total += (isTop() ? - m_position.Geometry.Column.get_PenetrationDepth(LinearUnit)
                        : m_position.Geometry.Column.get_PenetrationDepth(LinearUnit));
                }

                return total;
            }
        }
        /// <summary>
        /// Same scheme as TranslationX along the slab's Z extent, with distances measured from the
        /// up edge. The pairings differ from X: Typ_2 and Typ_4 are offset here while Typ_3 is
        /// centered, and CRF4 centers by X.
        /// </summary>
        public double TranslationZ
        {
            get
            {
                EUnitCase method = (EUnitCase)m_position.Common.UnitCase;
                switch (method)
                {
                    case EUnitCase.Typ_1:
                    case EUnitCase.Typ_3:
                    case EUnitCase.Typ_10: return (m_vSlab.Z - Z) / 2.0;
                    case EUnitCase.Typ_2:
                    case EUnitCase.Typ_4: if (m_column.IsEdgeUp) return m_column.get_e(LinearUnit); return m_vSlab.Z - Z - m_column.get_e(LinearUnit);
                    case EUnitCase.Typ_5: return (m_vSlab.Z - Z) / 2.0;
                    case EUnitCase.Typ_6: if (m_column.IsEdgeUp) return m_column.get_e(LinearUnit); if (m_column.IsEdgeDown) return m_vSlab.Z - Z - m_column.get_e(LinearUnit); return (m_vSlab.Z - Z) / 2.0;
                    case EUnitCase.Typ_7: if (m_column.IsEdgeUp) return m_column.get_c(LinearUnit); return m_vSlab.Z - Z - m_column.get_c(LinearUnit);
                    case EUnitCase.CRF3: if (m_column.IsEdgeUp) return 0; return m_vSlab.Z - System.Math.Max(X, Z);
                    case EUnitCase.CRF4: if (m_column.IsEdgeUp) return 0; if (m_column.IsEdgeDown) return m_vSlab.Z - Z; return (m_vSlab.Z - X) / 2.0;

                    default: return 0;
                }
            }
        }
        /// <summary>
        /// Typ_10 gives an oval, CRF3 an edge shape and every other unit case a box.
        /// </summary>
        public GeoType GeoType
        {
            get
            {
                switch ((EUnitCase)m_position.Common.UnitCase)
                {

                    case EUnitCase.CRF3:
                        return GeoType.Edge;
                    case EUnitCase.Typ_10:
                        return GeoType.Oval;
                    default:
                        return GeoType.Box;
                }
            }
        }
        /// <summary>
        /// Write-only; holds the slab whose X, Y and Z the translations are measured against.
        /// </summary>
        public IVirtualSlab Slab
        {
            set
            {
                m_vSlab = value;
            }
        }
        /// <summary>
        /// True for every unit case except Typ_5, Typ_6 and Typ_7, including unlisted ones.
        /// </summary>
        public bool isEdge()
        {
            if (m_position.Common.UnitCase == (int)EUnitCase.Typ_5 ||
                m_position.Common.UnitCase == (int)EUnitCase.Typ_6 ||
                m_position.Common.UnitCase == (int)EUnitCase.Typ_7)
                return false;

            return true;
        }
        /// <summary>
        /// The support is on top for bottom plates and single foundations, or for BSFlex when the load points
        /// upward. Everything else is drawn below the slab.
        /// </summary>
        public bool isTop()
        {
            if (m_position.Geometry.Slab.SlabType == SlabTyp.BottomPlate ||
                m_position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation ||
                (m_position.Common.Product == EProduct.BSFlex && m_position.Pririra.DirectionOfLoad == EDirectionOfLoad.UpwardLoad))
                return true;
            return false;
        }
    }
}
