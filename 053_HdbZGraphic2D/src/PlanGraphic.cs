/*
 * Draws a plan's contour polygons as polylines that share one bound colour, and tests mouse hits
 * against a bounding polygon in view coordinates. The viewport's drag handler drives OnMouseMove.
 * That method asks the position's motion corridors to move or rotate the element, then replays the
 * resulting change on the graphics through Move and Drive. Those overrides keep the insert point
 * and bounding polygon in step with the position. Colours flow from a controller into HdbZColor,
 * then into ActiveColor, then into every line. A hover swaps ActiveColor to the highlight colour,
 * and release restores it.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ASFrame.Extensions;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using SellaVia.ViewGraphic;
using HdbZ.Contracts;
using HdbZ.Geometry;
using HdbZ.Geometry.Plan;

#endregion

namespace HdbZ.Graphic2D
{
    

    public class PlanGraphic : AbstractBindingPartPicture, IDragable, IMouseClick, IMouseOver
    {
        bool m_allowMouseClick;
        bool m_allowMouseOver;
        /// <summary>
        /// Added to each scaled bounds-contour point and subtracted from the mouse point before
        /// scaling back to model units. Only the plan constructor sets it; other constructors leave
        /// it at (0, 0).
        /// </summary>
        readonly PointF m_offset;
        /// <summary>
        /// Called by release after the normal colour is restored.
        /// </summary>
        Action m_mouseReleaseHandler;

        Color m_hdbzColor;
        Color m_highlightColor;
        Color m_activeColor;

        /// <summary>
        /// The polygon constructor runs first. The body then replaces its rectangular
        /// BoundingPolygon with the plan's own outline at one tenth scale, e.g. (500, -200) becomes
        /// (50, -20).
        /// </summary>
        public PlanGraphic(vp_Viewport viewport, SchematicPlan plan, PointF offset,
            IColorProxyController colorController, bool isColor1, bool isConstructive)
            : this(viewport, plan.Contours, colorController, isColor1, isConstructive)
        {
            m_offset = offset;
            BoundingPolygon = plan.BoundingPolygon.ConvertToPoints().ToArray();
            // The points are edited in place inside the new array, so the array itself is not
            // rebuilt.
            foreach (var point in BoundingPolygon)
            {
                point.X /= 10d;
                point.Y /= 10d;
            }
        }

        public PlanGraphic(vp_Viewport viewport, IPolygon polygon,
            IColorProxyController colorController, bool isColor1, bool isConstructive)
            : this(viewport, new[] { polygon }, colorController, isColor1, isConstructive)
        {
        }

        /// <summary>
        /// Holds the view-space insert point that Drive rotates around. The Position setter, Move
        /// and Drive each update it.
        /// </summary>
        private vp_Point m_instertPoint = new vp_Point(0d,0d);

        public PlanGraphic(vp_Viewport viewport, IEnumerable<IPolygon> polygons, IColorProxyController colorController,
            bool isColor1, bool isConstructive)
            : base(viewport)
        {
            colorController.ThrowIfNull("colorController");

            if (isConstructive)
            {
                // Constructive elements keep a fixed green colour and get no highlight colour, so
                // a press on them leaves ActiveColor as it is.
                HdbZColor = Color.Green;
            }
            else
            {
                // isColor1 chooses which controller colour feeds HdbZColor. ForceTargetUpdate
                // copies that colour at once, so the assignment to ActiveColor below already sees
                // it.
                if (isColor1)
                {
                    m_bindings.AddOneWay(() => colorController.HdbZColor1, () => HdbZColor).ForceTargetUpdate();
                }
                else
                {
                    m_bindings.AddOneWay(() => colorController.HdbZColor2, () => HdbZColor).ForceTargetUpdate();
                }

                HightlightColor = Color.Red;
            }

            ActiveColor = HdbZColor;

            foreach (var polygon in polygons)
            {
                var line = new vp_PolyLine();
                Add(line);

                // Every polyline reads ActiveColor, so one assignment to ActiveColor recolours the
                // whole plan.
                m_bindings.AddOneWay(() => ActiveColor, () => line.LineColor).ForceTargetUpdate();

                var points = polygon.Points.ConvertToPoints();
                foreach (var point in points)
                {
                    line.NewPoint((double)point.X, (double)point.Y);
                }
            }

            // Bounds must be computed from the added lines before the rectangle is built. The
            // corners run down from Bounds.Y: Bounds (10, 40, 20, 30) gives (10,40), (30,40),
            // (30,10), (10,10).
            SetBounds();

            BoundingPolygon = new Vector2D[]
            {
                new Vector2D(Bounds.X, Bounds.Y),
                new Vector2D(Bounds.X, Bounds.Y) + new Vector2D(Bounds.Width, 0),
                new Vector2D(Bounds.X, Bounds.Y) + new Vector2D(Bounds.Width, -Bounds.Height),
                new Vector2D(Bounds.X, Bounds.Y) + new Vector2D(0, -Bounds.Height)
            }.ConvertToPoints().ToArray();

            // The backing fields start false, so these setters detect a change and register this
            // graphic with the viewport's click and hover handlers.
            allowHightlighting = true;
            allowMouseClick = true;
            allowMouseOver = true;

            ((IDragHandler)Viewport).Add(this);
        }

        #region ISelectableGraphic Members

        /// <summary>
        /// Registers with or unregisters from the viewport's click handler only when the value
        /// changes. Setting the same value again therefore does not add this graphic twice.
        /// </summary>
        public bool allowMouseClick
        {
            get { return m_allowMouseClick; }
            set
            {
                if (!Equals(m_allowMouseClick, value))
                {
                    m_allowMouseClick = value;

                    IMouseClickHandler viewbase = Viewport;
                    if (value) viewbase.Add(this); else viewbase.Remove(this);
                }
            }
        }

        /// <summary>
        /// Read only by the hover check; false stops the highlight swap.
        /// </summary>
        public bool allowHightlighting { get; set; }

        public bool allowMouseOver
        {
            get { return m_allowMouseOver; }
            set
            {
                if (!Equals(m_allowMouseOver, value))
                {
                    m_allowMouseOver = value;

                    IMouseOverHandler viewbase = Viewport;
                    if (value) viewbase.Add(this); else viewbase.Remove(this);
                }
            }
        }


        public string ID { get; set; }

        #endregion

        public PointD[] BoundingPolygon { get; set; }

        /// <summary>
        /// The position lives in Tag. The setter immediately recomputes the view-space insert point
        /// from Position.InsertPoint divided by 10.
        /// </summary>
        public IHDBZPosition Position
        {
            get { return (IHDBZPosition)Tag; }
            set
            {
                Tag = value;
                m_instertPoint.X = Position.InsertPoint.X / 10d;
                m_instertPoint.Y = Position.InsertPoint.Y / 10d;
            }
        }

        public Action MouseReleaseHandler
        {
            get { return m_mouseReleaseHandler; }
            set { m_mouseReleaseHandler = value; }
        }

        #region 颜色

        private static readonly PropertyChangedEventArgs m_hdbzColorArgs =
            EventExtensions.CreatePropertyChangedArgs<PlanGraphic>(o => o.HdbZColor);
        public Color HdbZColor
        {
            get { return m_hdbzColor; }
            set
            {
                if (!Equals(m_hdbzColor, value))
                {
                    m_hdbzColor = value;
                    firePropertyChangedEvent(m_hdbzColorArgs);
                }
            }
        }

        private static readonly PropertyChangedEventArgs m_highlightColorArgs =
            EventExtensions.CreatePropertyChangedArgs<PlanGraphic>(o => o.HightlightColor);
        public Color HightlightColor
        {
            get { return m_highlightColor; }
            set
            {
                if (!Equals(m_highlightColor, value))
                {
                    m_highlightColor = value;
                    firePropertyChangedEvent(m_highlightColorArgs);
                }
            }
        }

        private static readonly PropertyChangedEventArgs m_activeColorArgs =
            EventExtensions.CreatePropertyChangedArgs<PlanGraphic>(o => o.ActiveColor);
        public Color ActiveColor
        {
            get { return m_activeColor; }
            set
            {
                if (!Equals(m_activeColor, value))
                {
                    m_activeColor = value;
                    firePropertyChangedEvent(m_activeColorArgs);
                }
            }
        }

        #endregion

        /// <summary>
        /// This overload only tests for a hit and never changes the colour; the non-ref overload
        /// below also highlights.
        /// </summary>
        public override bool IsMouseOver(ref MouseEventArgs e)
        {
            return MouseOver(e);
        }

        public bool IsMouseOver(MouseEventArgs e)
        {
            // Only sets the highlight on a hit, where highlighting is allowed and a highlight
            // colour is set; release restores the normal colour.
            bool flag = MouseOver(e);
            // An empty HightlightColor, as set for constructive elements, leaves the colour
            // unchanged.
            if (flag && allowHightlighting && !HightlightColor.IsEmpty)
            {
                ActiveColor = HightlightColor;
            }
            return flag;
        }

        public bool MouseOver(MouseEventArgs e)
        {
            // The viewport converts the pixel position to physical coordinates. The cheap
            // rectangle test runs first, and the polygon test only runs when the point is inside
            // Bounds.
            var point = new PointD(Viewport[e.X], Viewport.get_Y_phys(e.Y));
            var flag = Bounds.Contains((float)point.X, (float)point.Y) &&
                       SellaVia.Math.Geo.PointInPolygon(BoundingPolygon, point);

            return flag;
        }

        /// <summary>
        /// Control alone rotates with a maximum angle and step of 5. Any other modifier state moves
        /// the element, and Alt alone narrows both limits to 1. Ctrl+Alt matches neither exact
        /// comparison, so it moves with limits of 5.
        /// </summary>
        public void OnMouseMove(object sender, MouseDragArgs e)
        {
            var maxRotateAngle = 5;
            var step = 5;

            // The insert point and angle are snapshotted before the corridor call, because that
            // call changes Position and the deltas below are taken against them.
            double v1 = Position.InsertPoint.X / 10d;
            double v2 = Position.InsertPoint.Y / 10d;
            double v3 = Position.Direction.Angle;
            Vector2D offsetVector = new Vector2D(m_offset.X, m_offset.Y);
            Vector2D mousepoint = new Vector2D(Viewport[e.X], Viewport.get_Y_phys(e.Y));
            if (Control.ModifierKeys == Keys.Control)
            {
                // The mouse point is converted back to model units: mouse (60, 25) with offset
                // (10, 5) gives (500, 200).
                if (Position.MotionCorridors.RotateStudRail(Position, maxRotateAngle, step, (mousepoint - offsetVector) * 10d))
                {
                    var d = Position.Direction.Angle - v3;
                    if (Math.Abs(d) > 0.0001)
                    {
                        Drive(m_instertPoint, d);
                    }
                    Viewport.Refresh();
                }
            }
            else
            {
                if (Control.ModifierKeys == Keys.Alt)
                {
                    maxRotateAngle = 1;
                    step = 1;
                }
                if (Position.MotionCorridors.MoveStudRail(Position, maxRotateAngle, step, (mousepoint - offsetVector) * 10d))
                {
                    var xo = Position.InsertPoint.X / 10d - v1;
                    var yo = Position.InsertPoint.Y / 10d - v2;
                    var d = Position.Direction.Angle - v3;
                    // Move runs before Drive so that the insert point used as the pivot has
                    // already been shifted to its new place.
                    Move(xo, yo);
                    // Angle changes of 0.0001 or less are ignored, so tiny rounding differences
                    // trigger no rotation.
                    if (Math.Abs(d) > 0.0001)
                    {
                        Drive(m_instertPoint, d);
                    }
                    Viewport.Refresh();
                }
            }
        }
        
        /// <summary>
        /// Undoes the hover highlight by returning to the base colour, then notifies any
        /// subscriber.
        /// </summary>
        public void release()
        {
            ActiveColor = HdbZColor;

            if (MouseReleaseHandler != null)
            {
                MouseReleaseHandler();
            }
        }

        /// <summary>
        /// Paints every polyline red for one draw, then sets them all back to the colour of the
        /// first line.
        /// </summary>
        public void SetHightLighting(Graphics g, bool hightLighting)
        {
            if (hightLighting)
            {
                var lines = Collection.OfType<vp_PolyLine>();
                var color = lines.Select(line => line.LineColor).Distinct().First();

                foreach (var line in lines)
                {
                    line.LineColor = Color.Red;
                }
                Draw(ref g);

                foreach (var line in lines)
                {
                    line.LineColor = color;
                }
            }
            else
            {
                Draw(ref g);
            }
        }

        /// <summary>
        /// Unregisters from the drag handler that the constructor registered with.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            ((IDragHandler)Viewport).Remove(this);
        }

        /// <summary>
        /// BoundingPolygon is rebuilt from Position.BoundsContur, so Position must already describe
        /// the new place. BoundingPolygon needs at least as many points as that contour has.
        /// </summary>
        public override void Move(double dx, double dy, double dz)
        {
            base.Move(dx, dy, dz);

            #region 更新位置数据

            m_instertPoint.X += dx;
            m_instertPoint.Y += dy;
            m_instertPoint.Z += dz;

            for (var i = 0; i < Position.BoundsContur.Count(); i++)
            {
                // Each contour point is scaled into view units and shifted by the offset, the
                // inverse of the conversion in OnMouseMove.
                BoundingPolygon[i].X = Position.BoundsContur[i].X / 10d + m_offset.X;
                BoundingPolygon[i].Y = Position.BoundsContur[i].Y / 10d + m_offset.Y;
            }

            SetBounds();
            #endregion
        }

        /// <summary>
        /// Rotates the insert point about DrivePoint by Angle, then rebuilds the bounding polygon
        /// and Bounds from Position in the same way Move does.
        /// </summary>
        public override void Drive(vp_Point DrivePoint, double Angle)
        {
            base.Drive(DrivePoint, Angle);

            #region 更新位置数据

            SellaVia.ViewGraphic.Geo.DrivePoint_DEG(DrivePoint, m_instertPoint, Angle);

            for (var i = 0; i < Position.BoundsContur.Count(); i++)
            {
                BoundingPolygon[i].X = Position.BoundsContur[i].X / 10d + m_offset.X;
                BoundingPolygon[i].Y = Position.BoundsContur[i].Y / 10d + m_offset.Y;
            }

            SetBounds();
            #endregion
        }

        /// <summary>
        /// Explicit member for the hover interface. It shares the base Tag, which also stores
        /// Position.
        /// </summary>
        object IMouseOver.Tag
        {
            get { return Tag; }
            set { Tag = value; }
        }
    }
}
