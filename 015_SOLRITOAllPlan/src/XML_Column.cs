/*
 * Describes one column, which may be rectangular, polygonal, trapezoidal or circular, and works
 * out which of its sides lie near outside points and how far away those points are. LimitMargin
 * must be set after Height and Width: it fixes a search box around the column and seeds the four
 * side distances. SetMarginRectangle or SetMarginCircle is then called once for each point to
 * test. Each call maps the point into the column's rotated frame, picks a side, keeps the smallest
 * distance for that side and marks the side in the four-character Border string. Rb, Rd and
 * Position read these results back.
 */
namespace SOLRITO.AllPlan
{
    using SOLRITO.AllPlan.Contracts;
    using SellaVia.Math;
    using System;
    using System.Collections.Generic;

    [Serializable]
    internal class XML_Column : IXML_Column
    {
        /// <summary>
        /// Corner points of the outline. Clear assigns a new list rather than emptying this one, so
        /// a list taken earlier through Points still holds the old corners.
        /// </summary>
        private List<PointD> _points = new List<PointD>();
        /// <summary>
        /// Callers fill this in through Center, because the getter hands out this same instance.
        /// Point_In and both margin methods measure from it.
        /// </summary>
        private PointD _center = new PointD();

        /// <summary>
        /// Raw width. The Width getter ignores it for circles, but LimitMargin and
        /// SetMarginRectangle read this field directly.
        /// </summary>
        private double _width;
        private int _countOfEdges;
        private bool _tangentEdges;
        /// <summary>
        /// _rdLimit and _rbLimit are half the search box in local x and y. For a rectangle, the
        /// four side distances start at twice those limits, which is larger than any distance a
        /// point inside the box can give, so the first point found on a side always replaces the
        /// seed.
        /// </summary>
        private double _rdLimit;
        private double _rbLimit;
        private double _rbTop;
        private double _rbBottom;
        private double _rdLeft;
        private double _rdRight;
        /// <summary>
        /// One flag per side in the order left, right, top, bottom, each '-' or 'X'. "----" means
        /// no side has been marked.
        /// </summary>
        private string _border;

        private eColumnPosition _position;

        private double _rotationAngle;
        private double _arrangementAngle; // Ausrichtwinkel -> Winkel dient der Ausrichtung für die Berechnungen

        public List<PointD> Points => _points;

        public eTypColumn Typ { get; set; }
        public double Height { get; set; }
        public double Width
        {
            get
            {
                // Example: Radius 150 gives Width 300 for a circle, whatever _width holds.
                if (Typ == eTypColumn.Circle)
                {
                    return Radius * 2;
                }
                else
                {
                    return _width;
                }
            }

            set
            {
                _width = value;
            }
        }
        public double Radius { get; set; }
        public double RotationAngle
        {
            get => _rotationAngle;
            set
            {
                _rotationAngle = value;
                // Every assignment here also overwrites ArrangementAngle, including the turns made
                // by SetPolygonHeightWidth and SetMarginCircle. To keep a different
                // ArrangementAngle, set it afterwards.
                ArrangementAngle = value;
            }
        }

        public double ArrangementAngle
        {
            get => _arrangementAngle;
            set => _arrangementAngle = value;
        }

        public PointD Center => _center;

        public int CountOfEdges
        {
            set => _countOfEdges = value;
        }

        public bool TangentEdges
        {
            set => _tangentEdges = value;
        }

        public double LimitMargin
        {
            set
            {
                // Height and _width are read only once, here, so they must be set first. Example:
                // Height 400, width 600 and margin 1000 give _rbLimit 1200, _rdLimit 1300, top and
                // bottom distances 2400, and left and right distances 2600.
                _rbLimit = (Height / 2) + value;
                _rdLimit = (_width / 2) + value;
                _rbTop = _rbLimit * 2;
                _rbBottom = _rbTop;
                _rdLeft = _rdLimit * 2;
                _rdRight = _rdLeft;
            }
        }

        public double Rb
        {
            get
            {
                // Returns the top distance when the top flag is set, otherwise the bottom one. If
                // neither side was found, that still holds its seed value.
                if (_border.Substring(2, 1).Equals("X"))
                {
                    return _rbTop;
                }
                else
                {
                    return _rbBottom;
                }
            }
        }

        public double Rd
        {
            get
            {
                // Returns the left distance when the left flag is set, otherwise the right one.
                if (_border.Substring(0, 1).Equals("X"))
                {
                    return _rdLeft;
                }
                else
                {
                    return _rdRight;
                }
            }
        }

        public eColumnPosition Position
        {
            get
            {
                // Edge needs at least one x side (left or right) and one y side (top or bottom)
                // marked. A single side, or the two x sides alone, gives border. Example: "X-X-"
                // is edge and "XX--" is border.
                if (_border == "----")
                {
                    return eColumnPosition.inner;
                }
                else if (_border.Substring(0, 1) == "X" || _border.Substring(1, 1) == "X")
                {
                    if (_border.Substring(2, 1) == "X" || _border.Substring(3, 1) == "X")
                    {
                        return eColumnPosition.edge;
                    }
                }
                return eColumnPosition.border;
            }
        }

        public string Border => _border;

        public XML_Column()
        {
            // Starts with no side marked, which Position reports as inner.
            this._border = "----";
        }

        //setzt Breite und Höhe bei Polygonen, die größere Länge ist indem die Höhe ist
        public void SetPolygonHeightWidth()
        {
            // Starts from index 1, so Points[0] is left out of the bounds and at least two points
            // are needed. The extents are axis-aligned in world coordinates, not in the column's
            // rotated frame.
            double minX, maxX, minY, maxY;
            minX = maxX = Points[1].X;
            minY = maxY = Points[1].Y;
            for (int i = 2; i < Points.Count; i++)
            {
                maxX = Math.Max(maxX, Points[i].X);
                minX = Math.Min(minX, Points[i].X);
                maxY = Math.Max(maxY, Points[i].Y);
                minY = Math.Min(minY, Points[i].Y);
            }
            Width = maxX - minX;
            Height = maxY - minY;

            // Keeps the longer extent as the width. Example: extents of 300 by 500 become width
            // 500 and height 300, and the column turns by minus 90 degrees, which also resets
            // ArrangementAngle.
            if (Height > Width)
            {
                double dummy = _width;
                _width = Height;
                Height = dummy;
                RotationAngle -= Math.PI / 2;
            }
        }
        public bool Point_In(PointD point)
        {
            switch (Typ)
            {
                case eTypColumn.Rectangle:
                case eTypColumn.Polygon:
                case eTypColumn.Trapezoid:
                    return Geo.PointInPolygon2(this._points.ToArray(), point);
                case eTypColumn.Circle:
                    // The test is inclusive: a point exactly Radius from the center counts as
                    // inside.
                    if (Math.Sqrt(Math.Pow(point.X - this._center.X, 2) + Math.Pow(point.Y - this._center.Y, 2)) <= this.Radius)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                // Types other than the four handled above never contain a point.
                default:
                    return false;
            }
        }

        /// <summary>
        /// Replaces the points list by a new empty one, so new points can be added through Points.
        /// </summary>
        public void Clear()
        {
            // Only the points and the side flags reset. Distances, limits and rotation keep their
            // values, so LimitMargin has to be set again if those should start over.
            _points = new List<PointD>();
            _border = "----";
        }

        /// <summary>
        /// The side is chosen from the direction of PC from the center, while P supplies the
        /// distance that is compared and stored.
        /// </summary>
        public void SetMarginRectangle(PointD P, PointD CornerPoint, PointD PC)
        {
            double Xs, Ys;

            double yk = Height / 2;
            double xk = _width / 2;

            double alpha;
            // alpha is the direction of PC in degrees, measured from the column's local x axis.
            // Example: PC straight left of the center with RotationAngle 0 gives atan2 = π and
            // alpha 180, the left side. Adding 360 keeps alpha non-negative, but a negative
            // RotationAngle can push it above 360, which the right-side test accepts up to 370.
            if (Math.Atan2(PC.Y - this._center.Y, PC.X - this._center.X) >= 0)
            {
                alpha = (Math.Atan2(PC.Y - this._center.Y, PC.X - this._center.X) - RotationAngle) * 180 / Math.PI;
            }
            else
            {
                alpha = ((Math.Atan2(PC.Y - this._center.Y, PC.X - this._center.X) + (2 * Math.PI)) - RotationAngle) * 180 / Math.PI;
            }

            if (alpha < 0)
            {
                alpha += 360;
            }

            // Turns P minus the center by minus RotationAngle into the column frame. Example: with
            // RotationAngle π/2, a point 100 above the center gives Xs 100 and Ys 0, so it lies
            // off the right face.
            Xs = Math.Cos(RotationAngle) * (P.X - _center.X) + Math.Sin(RotationAngle) * (P.Y - _center.Y);

            Ys = (-Math.Sin(RotationAngle) * (P.X - _center.X)) + (Math.Cos(RotationAngle) * (P.Y - _center.Y));

            // innerhalb der Bitterlinien
            if (((Xs >= (-_rdLimit)) && (Xs <= _rdLimit)) && ((Ys >= (-_rbLimit)) && (Ys <= _rbLimit)))
            {
                // linke Seite
                if ((alpha >= 170.0) && (alpha <= 190))
                {
                    // Within ±10 degrees of a face direction, only that face is tested. Its
                    // distance |Xs| - xk is kept if smaller, and the left flag is set only while
                    // the right flag is clear, so these sectors never mark both x faces.
                    if (((Math.Abs(Xs) - xk) < _rdLeft) && (this._border[1] != 'X'))
                    {
                        this._rdLeft = Math.Round(Math.Abs(Xs) - xk, 2);

                        // Insert followed by Remove replaces one character: "----" becomes "X----"
                        // and then "X---". The other sides do the same at indexes 1, 2 and 3.
                        this._border = this._border.Insert(0, "X");
                        this._border = this._border.Remove(1, 1);

                    }
                }
                // rechte Seite
                else if ((alpha >= 0.0 && alpha <= 10) || (alpha >= 350.0 && alpha <= 370))
                {
                    // Mirrors the left face: Xs - xk must beat the stored right distance, and the
                    // left flag must be clear.
                    if ((Xs - xk < _rdRight) && (this._border[0] != 'X'))
                    {
                        this._rdRight = Math.Round(Xs - xk, 2);

                        this._border = this._border.Insert(1, "X");
                        this._border = this._border.Remove(2, 1);
                    }
                }
                // obere Seite
                else if ((alpha >= 80.0 && alpha <= 100))
                {
                    // Top and bottom block each other in the same way, measuring Ys against half
                    // the height.
                    if (((Ys - yk) < _rbTop) && (this._border[3] != 'X'))
                    {
                        this._rbTop = Math.Round(Ys - yk, 2);

                        this._border = this._border.Insert(2, "X");
                        this._border = this._border.Remove(3, 1);

                    }
                }
                // untere Seite
                else if ((alpha >= 260.0) && (alpha <= 280))
                {
                    if ((Math.Abs(Ys) - yk < _rbBottom) && (this._border[2] != 'X'))
                    {
                        this._rbBottom = Math.Round(Math.Abs(Ys) - yk, 2);

                        this._border = this._border.Insert(3, "X");
                        this._border = this._border.Remove(4, 1);
                    }
                }
                else
                {
                    // Outside the four sectors, P is tested against each axis separately, so a
                    // corner point can mark one x side and one y side in the same call.
                    if (Xs <= -xk)
                    {
                        if ((Math.Abs(Xs) - xk) < _rdLeft)
                        {
                            this._rdLeft = Math.Round(Math.Abs(Xs) - xk, 2);
                            this._border = this._border.Insert(0, "X");
                            this._border = this._border.Remove(1, 1);

                        }
                    }
                    else if (Xs >= xk)
                    {
                        if ((Xs - xk) < _rdRight)
                        {
                            this._rdRight = Math.Round(Xs - xk, 2);
                        }
                        this._border = this._border.Insert(1, "X");
                        this._border = this._border.Remove(2, 1);
                    }

                    if (Ys >= yk)
                    {
                        if ((Ys - yk) < _rbTop)
                        {
                            this._rbTop = Math.Round(Ys - yk, 2);
                        }

                        this._border = this._border.Insert(2, "X");
                        this._border = this._border.Remove(3, 1);

                    }
                    else if (Ys <= -yk)
                    {
                        if ((Math.Abs(Ys) - yk) < _rbBottom)
                        {
                            this._rbBottom = Math.Round(Math.Abs(Ys) - yk, 2);
                            this._border = this._border.Insert(3, "X");
                            this._border = this._border.Remove(4, 1);

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Treats the circle as having four faces at distance Radius from the center. Unlike the
        /// rectangle, P gives both the direction and the distance. The first point that falls
        /// outside every face sector turns the column so that this point faces its top.
        /// </summary>
        public void SetMarginCircle(PointD P)
        {
            // Half-width of each face sector in degrees: 1 while no side is marked and 10
            // afterwards. Until a first side is found, almost every direction therefore falls
            // through to the turning branch below.
            double closeToOneXNumber = 10;
            double Xs, Ys;
            double radius = Radius;
            double yk = radius;
            double xk = radius;

            double alpha;
            if (Math.Atan2(P.Y - this._center.Y, P.X - this._center.X) >= 0)
            {
                alpha = (Math.Atan2(P.Y - this._center.Y, P.X - this._center.X) - RotationAngle) * 180 / Math.PI;
            }
            else
            {
                alpha = ((Math.Atan2(P.Y - this._center.Y, P.X - this._center.X) + (2 * Math.PI)) - RotationAngle) * 180 / Math.PI;
            }

            if (alpha < 0)
            {
                alpha += 360;
            }

            Xs = Math.Cos(RotationAngle) * (P.X - _center.X) + Math.Sin(RotationAngle) * (P.Y - _center.Y);
            Ys = (-Math.Sin(RotationAngle) * (P.X - _center.X)) + (Math.Cos(RotationAngle) * (P.Y - _center.Y));

            // Accepts P when its distance outside the circle is at most _rdLimit, the x limit from
            // LimitMargin. The rectangle's box test is not used here.
            if ((Math.Sqrt(Math.Pow(Xs, 2) + Math.Pow(Ys, 2)) - radius) <= _rdLimit)
            {
                if (_border == "----")
                {
                    closeToOneXNumber = 1;
                }
                else
                {
                    closeToOneXNumber = 10;
                }

                // linke Seite
                if ((alpha >= 180 - closeToOneXNumber) && (alpha <= 180 + closeToOneXNumber))
                {
                    // Unlike the rectangle, the circle's sectors do not check the opposite flag,
                    // so left and right can both be marked.
                    if ((Math.Abs(Xs) - xk) < _rdLeft)
                    {
                        this._rdLeft = Math.Round(Math.Abs(Xs) - xk, 2);

                        this._border = this._border.Insert(0, "X");
                        this._border = this._border.Remove(1, 1);

                    }
                }
                // rechte Seite
                else if ((alpha >= 0 && alpha <= closeToOneXNumber) || ((alpha >= 360 - closeToOneXNumber) && (alpha <= 360)))
                {
                    if ((Xs - xk < _rdRight))
                    {
                        this._rdRight = Math.Round(Xs - xk, 2);

                        this._border = this._border.Insert(1, "X");
                        this._border = this._border.Remove(2, 1);
                    }
                }
                // obere Seite
                else if ((alpha >= 90 - closeToOneXNumber) && (alpha <= 90 + closeToOneXNumber))
                {
                    if ((Ys - yk) < _rbTop)
                    {
                        this._rbTop = Math.Round(Ys - yk, 2);

                        this._border = this._border.Insert(2, "X");
                        this._border = this._border.Remove(3, 1);

                    }
                }
                // untere Seite
                else if ((alpha >= 270 - closeToOneXNumber) && (alpha <= 270 + closeToOneXNumber))
                {
                    if ((Math.Abs(Ys) - yk < _rbBottom))
                    {
                        this._rbBottom = Math.Round(Math.Abs(Ys) - yk, 2);

                        this._border = this._border.Insert(3, "X");
                        this._border = this._border.Remove(4, 1);
                    }
                }
                else if (_border == "----")
                {
                    // The column is turned by alpha - 90 degrees, taken in 0..360 so that later
                    // alphas stay in 0..360, and in radians, so that this first edge lies at its
                    // top; Ys is then the edge's distance.
                    RotationAngle += ((alpha + 270) % 360) * Math.PI / 180;
                    // After the turn, P lies on the new local y axis, so its whole distance from
                    // the center becomes Ys. Example: starting from RotationAngle 0, alpha 45
                    // turns the column by 315 degrees, and the same point then gives alpha 45 -
                    // 315 + 360 = 90.
                    Ys = Math.Sqrt(Math.Pow(Xs, 2) + Math.Pow(Ys, 2));
                    if ((Ys - yk) < _rbTop)
                    {
                        this._rbTop = Math.Round(Ys - yk, 2);

                        this._border = this._border.Insert(2, "X");
                        this._border = this._border.Remove(3, 1);
                    }
                }
                else
                {
                    // Same per-axis test as for rectangles, but here a side is marked only when
                    // its distance improves.
                    if (Xs <= -xk)
                    {
                        if ((Math.Abs(Xs) - xk) < _rdLeft)
                        {
                            this._rdLeft = Math.Round(Math.Abs(Xs) - xk, 2);
                            this._border = this._border.Insert(0, "X");
                            this._border = this._border.Remove(1, 1);

                        }
                    }
                    else if (Xs >= xk)
                    {
                        if ((Xs - xk) < _rdRight)
                        {
                            this._rdRight = Math.Round(Xs - xk, 2);
                            this._border = this._border.Insert(1, "X");
                            this._border = this._border.Remove(2, 1);
                        }
                    }

                    if (Ys >= yk)
                    {
                        if ((Ys - yk) < _rbTop)
                        {
                            this._rbTop = Math.Round(Ys - yk, 2);

                            this._border = this._border.Insert(2, "X");
                            this._border = this._border.Remove(3, 1);
                        }
                    }
                    else if (Ys <= -yk)
                    {
                        if ((Math.Abs(Ys) - yk < _rbBottom))
                        {
                            this._rbBottom = Math.Round(Math.Abs(Ys) - yk, 2);
                            this._border = this._border.Insert(3, "X");
                            this._border = this._border.Remove(4, 1);
                        }
                    }
                }
            }
        }
    }
}
