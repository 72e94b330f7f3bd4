/*
 * Describes a wall as a polygon and places a centre point on it. SetWidthHeight takes _L from the
 * first edge and Height from the second. SetLeftRightSide picks the end nearest a given point and
 * adds half a turn for the left end. SetCenter then uses these results, plus the axis and inner
 * corner side set beforehand, to give the centre in plan coordinates. TouchWallToWall and Point_In
 * answer geometric questions about the polygon.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Xml.Linq;
using SellaVia.Math;
using SOLRITO.AllPlan.Contracts;



namespace SOLRITO.AllPlan
{
    [Serializable]
    class XML_Wall : IXML_Wall
    {
        public enum eSide { left, right }
        private eSide _side;
        public eSide Side
        {
            get { return _side; }
        }

        private double _rotationAngle;
        public double RotationAngle
        {
            get { return _rotationAngle; }
            // Setting the rotation also overwrites ArrangementAngle, so a different arrangement
            // angle must be set afterwards.
            set
            {
                _rotationAngle = value;
                ArrangementAngle = value;
            }
        }
        private double _arrangementAngle;
        public double ArrangementAngle
        {
            get { return _arrangementAngle; }
            set { _arrangementAngle = value; }
        }

        public double Height { get; set; }
        public double Width { get; set; }

        private eSide _internalCornerSide;
        private List<PointD> _points = new List<PointD>();

        public List<PointD> Points
        {
            get { return _points; }
        }
        private PointD _startPoint = new PointD();
        public PointD StartPoint
        {
            get { return _startPoint; }
        }
        private PointD _center = new PointD();
        public PointD Center
        {
            get { return _center; }
        }
        private PointD _endPoint = new PointD();
        public PointD EndPoint
        {
            get { return _endPoint; }
        }

        private string _axis;
        public string Axis
        {
            set { _axis = value; }
        }
        private double _L;

        public eSide InternalCornerside
        {
            set { _internalCornerSide = value; }
        }
        public void SetWidthHeight()
        {
            // Needs at least three points. For example, (0,0), (300,0), (300,20) give _L 300,
            // Height 20, and Width 40 after the cap of twice the height.
            _L = Math.Sqrt(Math.Pow(_points[1].X - _points[0].X, 2) + Math.Pow(_points[1].Y - _points[0].Y, 2));
            Height = Math.Sqrt(Math.Pow(_points[2].X - _points[1].X, 2) + Math.Pow(_points[2].Y - _points[1].Y, 2));
            Width = _L;
            if (Width > 2 * Height)
            {
                Width = 2 * Height;
            }
        }
        public bool Point_In(PointD point)
        {
            return Geo.PointInPolygon2(_points.ToArray(), point);
        }
        public void SetLeftRightSide(PointD point)
        {
            // Equal distances count as right. Choosing left adds π through the property, which
            // also resets ArrangementAngle; a second left call adds another π.
            if (Math.Sqrt(Math.Pow(point.X - _startPoint.X, 2) + Math.Pow(point.Y - _startPoint.Y, 2)) <
               Math.Sqrt(Math.Pow(point.X - _endPoint.X, 2) + Math.Pow(point.Y - _endPoint.Y, 2)))
            {
                _side = eSide.left;
                RotationAngle = RotationAngle + Math.PI;
            }
            else
            {
                _side = eSide.right;
            }
        }
        public bool TouchWallToWall(XML_Wall checkWall)
        {
            // The modulo pairs the last point with the first, so the closing edge is checked too.
            // The first touching pair ends the search.
            foreach (PointD point1 in _points)
            {
                PointD point2 = _points[(_points.IndexOf(point1) + 1) % _points.Count];
                foreach (PointD pointCheck1 in checkWall.Points)
                {
                    PointD pointCheck2 = checkWall.Points[(checkWall.Points.IndexOf(pointCheck1) + 1) % checkWall.Points.Count];
                    if (TouchLineToLine(point1, point2, pointCheck1, pointCheck2))
                        return true;
                }
            }
            return false;
        }
        private bool TouchLineToLine(PointD L1A, PointD L1E, PointD L2A, PointD L2E)
        {
            PointD perpencidularPoint = new PointD();
            bool isTouch = false;
            // A touch needs both ends of the second segment within 0.1 of the first segment, as
            // measured by Geo.Get_MinL_PointLine.
            if (Geo.Get_MinL_PointLine(L1A, L1E, L2A, ref perpencidularPoint) <= 0.1 &&
                Geo.Get_MinL_PointLine(L1A, L1E, L2E, ref perpencidularPoint) <= 0.1)
            {
                isTouch = true;
            }
            return isTouch;
        }
        /// <summary>
        /// Builds the centre in the wall's own frame, rotates it, then shifts it to a corner point.
        /// SetWidthHeight and SetLeftRightSide must run first.
        /// </summary>
        public void SetCenter(byte lCase)
        {
            double rAngle = 0;
            // With lCase 8, Y is Width/2 when the side differs from the inner corner side,
            // otherwise (2·Height − Width)/2. So Height 20 and Width 40 give 0.
            if (lCase == (byte)8)
            {
                if (_side != _internalCornerSide)
                {
                    _center.Y = Width / 2;
                }
                else
                {
                    _center.Y = (2 * Height - Width) / 2;
                }
            }
            else
            {
                _center.Y = Height / 2;
            }
            switch (_side)
            {
                case eSide.left: _center.X = Width / 2;
                    // Subtracting π undoes the half turn that SetLeftRightSide added for the left
                    // side.
                    rAngle = RotationAngle - Math.PI;
                    break;
                case eSide.right: _center.X = _L - Width / 2;
                    rAngle = RotationAngle;
                    break;
            }
            // X is saved because the next line overwrites _center.X before Y is computed. Right
            // side, _L 300, Width 40, Height 20 and rAngle 0 give (280, 10) before the shift.
            double x = _center.X;
            _center.X = Math.Round((0) + (_center.X - (0)) * Math.Cos(rAngle) - (_center.Y - (0)) * Math.Sin(rAngle), 5);
            _center.Y = Math.Round((0) + (x - (0)) * Math.Sin(rAngle) + (_center.Y - (0)) * Math.Cos(rAngle), 5);
            // The axis string picks the origin corner: the third point for the right-side axis,
            // otherwise the first point.
            if (_axis == "e_AXIS_ON_RIGHT_SIDE")
            {
                _center.X = _center.X + _points[2].X;
                _center.Y = _center.Y + _points[2].Y;
            }
            else
            {
                _center.X = _center.X + _points[0].X;
                _center.Y = _center.Y + _points[0].Y;
            }
        }
    }
}
