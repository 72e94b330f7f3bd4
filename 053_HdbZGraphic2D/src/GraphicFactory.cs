using System;
using System.Drawing;
using System.Linq;
using HdbZ.Contracts;
using HdbZ.Geometry.Plan;
using SOLRITO.Project;
using SellaVia.ViewGraphic;

namespace HdbZ.Graphic2D
{
    /// <summary>
    /// The HDB-Z plan graphics of a calculated arrangement: the draggable element outlines, their
    /// motion corridors and the vibration channels (installation rows) with their dimension lines.
    /// </summary>
    public static class GraphicFactory
    {
        /// <summary>
        /// Half the recommended width of an installation row (10 cm), in mm: a vibration channel
        /// runs this far on both sides of the corridor of its ring.
        /// </summary>
        public static double GetOffsetVibrationChannels(HDBPosition position)
        {
            return 50;
        }

        /// <summary>The channels are drawn in viewport units, so the offset is divided by 10.</summary>
        public static vp_PartPicture CreateVibrationChannels(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement)
        {
            return VibrationChannelsFactory.CreateVibrationChannels(position, viewport, arrangement, GetOffsetVibrationChannels(position) / 10);
        }

        public static vp_PartPicture CreateVibrationChannelsWithDimensionlines(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement)
        {
            var picture = new VibrationChannels(viewport);
            picture.Add(CreateVibrationChannels(position, viewport, arrangement));
            picture.Add(VibrationChannelsDimensionlinesFactory.CreateDimensionlines(position, viewport, arrangement, GetOffsetVibrationChannels(position)));
            return picture;
        }

        public static vp_PartPicture CreateMotionCorridors(vp_Viewport viewport, IHDBZArrangement arrangement)
        {
            return new MotionCorridors(viewport, arrangement.Elements
                .Where(element => element.MotionCorridors?.CorridorList != null)
                .SelectMany(element => element.MotionCorridors.CorridorList));
        }

        /// <summary>
        /// Elements of even rings take the first HDB-Z colour, those of odd rings the second, as in
        /// the section; constructive elements are drawn green.
        /// </summary>
        public static PlanGraphic CreatePlan(vp_Viewport viewport, IHDBZPosition position, PointF offset,
            IColorProxyController colorController, Action mouseReleaseHandler)
        {
            var plan = new PlanGraphic(viewport, new SchematicPlan(position), offset, colorController,
                position.RingNumber % 2 == 0, position.Element.ElementType == EElementType.ConstructiveElement);
            plan.Position = position;
            plan.MouseReleaseHandler = mouseReleaseHandler;
            return plan;
        }
    }
}
