/*
 * Converts an HDBS position into a slab support geometry model. Only a position that implements
 * IPositionHDBS and has IsHDBS set produces a model. The support type then selects an end or an
 * intermediate support, and every other case returns null.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Linq;

namespace SOLRITO.Geometry
{
    internal class GeometryModelStrategy_HDBS : GeometryModelBaseStrategy
    {
        public GeometryModelStrategy_HDBS()
        {

        }

        public override IGeometryModel CreateGeometryModel(IPosition position)
        {
            if (position==null)
            {
                return null;
            }
            var posHDBS = position as IPositionHDBS;
            if (posHDBS == null)
            {
                return null;
            }
            HDBSSupportBaseModel model=null;
            if (posHDBS.IsHDBS)
            {
                switch (posHDBS.Common.SupportType)
                {
                    case ESupportType.EndSupport:
                        // Both support kinds get the same four arguments: Beff, support T and slab
                        // H, each in millimetres, plus SlabWidthOption.
                        model = new EndSupportHDBSModel(posHDBS.Geometry.Slab.Beff.Value(Linear.mm),
                         posHDBS.Geometry.Support.T.Value(Linear.mm),
                           posHDBS.Geometry.Slab.H.Value(Linear.mm),
                            posHDBS.Geometry.Slab.SlabWidthOption);
                        break;
                    case ESupportType.IntermediatesSupports:
                        model = new IntermediateSupportHDBSModel(posHDBS.Geometry.Slab.Beff.Value(Linear.mm),
                         posHDBS.Geometry.Support.T.Value(Linear.mm),
                           posHDBS.Geometry.Slab.H.Value(Linear.mm),
                            posHDBS.Geometry.Slab.SlabWidthOption);
                        break;
                }
            }
            return model;
        }

        /// <summary>
        /// 获取静点最小高度值
        /// </summary>
        private double GetstaticHeight(IPositionHDBS posHDBS)
        {
            // Takes the larger of the slab's D and Dy in millimetres, so 250 and 230 give 250.
            return Math.Max(posHDBS.Geometry.Slab.D.Value(Linear.mm),
                posHDBS.Geometry.Slab.Dy.Value(Linear.mm));
        }
    }
}
