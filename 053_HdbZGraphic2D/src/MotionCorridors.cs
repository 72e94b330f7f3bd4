/*
 * Builds one graphic for each distinct corridor: a translate corridor becomes a straight line, and
 * a rotate corridor becomes an arc. Model coordinates are scaled by one tenth into view units.
 * Every graphic is bound one-way to this picture's LineColor and LineStyle, so setting either
 * property restyles all corridors at once. A dictionary records which graphic belongs to which
 * corridor, and Clear empties it together with the base picture.
 */
#region

using System.Collections.Generic;
using System.Drawing;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SellaVia.ViewGraphic;

#endregion

namespace HdbZ.Graphic2D
{
    internal class MotionCorridors : AbstractBindingPartPicture
    {
        /// <summary>
        /// Keys are the corridors already drawn. The constructor uses the map to skip a corridor
        /// that appears twice in the input.
        /// </summary>
        private readonly Dictionary<ICorridor, vp_ViewBase> m_corridorGraphicMap;
        

        public MotionCorridors(vp_Viewport viewport, IEnumerable<ICorridor> corridors)
            : base(viewport)
        {
            m_corridorGraphicMap = new Dictionary<ICorridor, vp_ViewBase>();
            
            foreach (var corridor in corridors)
            {
                if (!m_corridorGraphicMap.ContainsKey(corridor))
                {
                    var type = corridor.GetType();
                    // The translate check comes first, so a corridor implementing both interfaces
                    // is drawn as a line. A corridor of neither type gets no graphic and is not
                    // added to the map.
                    if (typeof(ITranslateCorridor).IsAssignableFrom(type))
                    {
                        var line = new vp_Line();
                        Add(line);

                        // Each coordinate is divided by 10: a StartVec of (1200, 350) is drawn at
                        // (120, 35).
                        line.SetValue(corridor.StartVec.X / 10d, corridor.StartVec.Y / 10d, corridor.EndVec.X / 10d, corridor.EndVec.Y / 10d);
                        // ForceTargetUpdate pushes the current value immediately, so a new line
                        // starts gray and dashed instead of waiting for the next property change.
                        m_bindings.AddOneWay(() => LineColor, () => line.LineColor).ForceTargetUpdate();
                        m_bindings.AddOneWay(() => LineStyle, () => line.LineStyle).ForceTargetUpdate();

                        m_corridorGraphicMap.Add(corridor, line);
                    }
                    else if (typeof(IRotateCorridor).IsAssignableFrom(type))
                    {
                        var corridor2 = (IRotateCorridor)corridor;
                        var arc = new vp_Arc();
                        Add(arc);

                        // The midpoint and radius are scaled by one tenth, but the start and end
                        // angles are passed through unchanged.
                        arc.SetValue(corridor2.Midpoint.X / 10d, corridor2.Midpoint.Y / 10d, corridor2.Radius / 10d, corridor2.StartAngle, corridor2.EndAngle);

                        m_bindings.AddOneWay(() => LineColor, () => arc.LineColor).ForceTargetUpdate();
                        m_bindings.AddOneWay(() => LineStyle, () => arc.LineStyle).ForceTargetUpdate();

                        m_corridorGraphicMap.Add(corridor, arc);
                    }
                }
            }
        }

        #region Color属性

        private static readonly System.ComponentModel.PropertyChangedEventArgs m_lineColorArgs =
            EventExtensions.CreatePropertyChangedArgs<MotionCorridors>(o => o.LineColor);
        Color m_lineColor = Color.Gray;
        public Color LineColor
        {
            get { return m_lineColor; }
            set
            {
                if (!Equals(m_lineColor, value))
                {
                    m_lineColor = value;
                    firePropertyChangedEvent(m_lineColorArgs);
                }
            }
        }

        #endregion

        #region LineStyle属性

        private static readonly System.ComponentModel.PropertyChangedEventArgs m_lineStyleArgs =
            EventExtensions.CreatePropertyChangedArgs<MotionCorridors>(o => o.LineStyle);
        System.Drawing.Drawing2D.DashStyle m_lineStyle = System.Drawing.Drawing2D.DashStyle.Dash;
        public System.Drawing.Drawing2D.DashStyle LineStyle
        {
            get { return m_lineStyle; }
            set
            {
                if (!Equals(m_lineStyle, value))
                {
                    m_lineStyle = value;
                    firePropertyChangedEvent(m_lineStyleArgs);
                }
            }
        }
        #endregion

        public override void Clear()
        {
            base.Clear();
            // Emptying the map with the graphics keeps it from pointing at shapes that are no
            // longer in the picture.
            m_corridorGraphicMap.Clear();
        }
    }
}
