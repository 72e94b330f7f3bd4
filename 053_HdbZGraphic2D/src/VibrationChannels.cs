/*
 * An empty picture part for a viewport that adds no graphics beyond its base.
 */
#region

using SellaVia.ViewGraphic;

#endregion

namespace HdbZ.Graphic2D
{
    internal class VibrationChannels : AbstractBindingPartPicture
    {
        public VibrationChannels(vp_Viewport viewport)
            : base(viewport)
        {
        }
        
    }
}
