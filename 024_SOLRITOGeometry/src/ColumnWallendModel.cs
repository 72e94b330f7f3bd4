/*
 * Wall-end column model whose bounds depend on its two lengths and on whether EdgeY is set. Every
 * setter for those lengths and for either edge recomputes the rectangle, so the bounds stay in
 * step with the inputs.
 */
using System.Drawing;

using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    public class  ColumnWallendModel: ColumnBaseModel,IColumnWallendModel
    {
        private double m_LengthOfInfluence;
        private double m_Wallthickness;
        /// <summary>
        /// EdgeY is still null at this point, so the bounds built during construction use the
        /// upright orientation until an edge is assigned.
        /// </summary>
        public ColumnWallendModel(double wallthickness, double lengthOfInfluence)
        {
            LengthOfInfluence = lengthOfInfluence;
            Wallthickness = wallthickness;
        }
        public override EColumnShape ColumnType => EColumnShape.Rectangular;

        public double LengthOfInfluence
        {
            get { return m_LengthOfInfluence; }
            set { m_LengthOfInfluence = value; SetColumnBounds(); }
        }

        public double Wallthickness
        {
            get { return m_Wallthickness; }
            set { m_Wallthickness = value; SetColumnBounds(); }
        }

        
        /// <summary>
        /// Overridden to trigger a recomputation; EdgeX itself does not change the result, only
        /// EdgeY does.
        /// </summary>
        public override IEdgeModel EdgeX 
        { 
            get => base.EdgeX;
            set
            {
                base.EdgeX = value;
                SetColumnBounds();
            }
        }

        public override IEdgeModel EdgeY
        {
            get => base.EdgeY;
            set
            {
                base.EdgeY = value;
                SetColumnBounds();
            }
        }

        /// <summary>
        /// With EdgeY set the wall lies along X: LengthOfInfluence 400 and Wallthickness 200 give X
        /// = -200, Y = -100, Width 400, Height 200. With EdgeY null the two sizes swap axes, and
        /// setting EdgeY back to null reverts to that orientation.
        /// </summary>
        protected override void SetColumnBounds()
        {
            if (EdgeY != null)
            {
                m_ColumnBounds.X = (float)-LengthOfInfluence / 2;
                m_ColumnBounds.Y = (float)-Wallthickness / 2;
                m_ColumnBounds.Width = (float)LengthOfInfluence;
                m_ColumnBounds.Height = (float)Wallthickness;
            }
            else
            {
                m_ColumnBounds.X = (float)-Wallthickness / 2;
                m_ColumnBounds.Y = (float)-LengthOfInfluence / 2;
                m_ColumnBounds.Width = (float)Wallthickness;
                m_ColumnBounds.Height = (float)LengthOfInfluence;
            }
        }
    }
}
