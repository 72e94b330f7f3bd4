/*
 * Draws one or more polygons as polylines in a viewport picture: the constructor builds one
 * vp_PolyLine per contour, copies its points and binds that line's colour one-way to LineColor, so
 * a LineColor change announced through firePropertyChangedEvent reaches every line.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using ASFrame.Extensions;
using SOLRITO.Contracts.Geometry;
using SellaVia.ViewGraphic;

namespace HdbZ.Graphic2D
{
    /// <summary>
    /// Outlines of an HDB-Z geometry model, one polyline per contour, in the model's coordinates.
    /// Every polyline follows LineColor.
    /// </summary>
    public class ContourGraphic : AbstractBindingPartPicture
    {
        /// <summary>
        /// Built once and reused for every LineColor change.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_lineColorArgs =
            EventExtensions.CreatePropertyChangedArgs<ContourGraphic>(o => o.LineColor);

        private Color m_lineColor = Color.Black;

        public ContourGraphic(vp_Viewport viewport, IPolygon contour)
            : this(viewport, new[] { contour })
        {
        }

        public ContourGraphic(vp_Viewport viewport, IEnumerable<IPolygon> contours)
            : base(viewport)
        {
            foreach (var contour in contours)
            {
                var line = new vp_PolyLine();
                Add(line);
                m_bindings.AddOneWay(() => LineColor, () => line.LineColor).ForceTargetUpdate();
                foreach (var point in contour.Points)
                {
                    line.NewPoint(point.X, point.Y);
                }
            }
            // Called only after every contour's points are added, so all of them count.
            SetBounds();
        }

        public Color LineColor
        {
            get { return m_lineColor; }
            set
            {
                // Setting an equal colour raises no event, so the bindings react only to a real
                // change.
                if (!Equals(m_lineColor, value))
                {
                    m_lineColor = value;
                    firePropertyChangedEvent(m_lineColorArgs);
                }
            }
        }
    }
}
