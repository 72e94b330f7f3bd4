/*
 * Builds four-corner outlines as PointD lists. The outlines are a rectangle centred on the origin,
 * a variant with tilted bottom and left edges, and flagged beam, column and corner shapes that
 * also return reference points on their edges. The richer overloads start from the plain rectangle
 * and move or replace its corners in place, so they all rely on its corner order. switchIndex
 * swaps list entries after a mirror.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media;
using SellaVia.Math;

namespace SOLRITO.Graphic3D
{
    public static class ContourHelper
    {
        /// <summary>
        /// The order is fixed and other overloads index into it directly: width 4 and height 2 give
        /// (-2,-1), (2,-1), (2,1), (-2,1).
        /// </summary>
        public static List<PointD> CreateContour(double width, double height)
        {
            return new List<PointD>()
            {
                new PointD(-width/2, -height / 2),
                new PointD(width / 2, -height / 2),
                new PointD(width/ 2, height / 2),
                new PointD(-width / 2, height / 2)
            };
        }

        /// <summary>
        /// A call with only width and height binds to the overload above, so this one runs only
        /// when an angle is passed. Angles are in degrees.
        /// </summary>
        public static List<PointD> CreateContour(double width, double height, double angleE = 0, double angleC = 0)
        {
            var ps = CreateContour(width, height);

            // Corners 0 and 1 move in opposite directions by tan(angleE)·width/2. With width 4,
            // height 2 and angleE 45, corner 0 goes from y -1 to about 1 and corner 1 to about -3.
            ps[0].Y += Math.Tan(angleE * Math.PI / 180) * width / 2;
            ps[1].Y -= Math.Tan(angleE * Math.PI / 180) * width / 2;

            ps[0].X -= Math.Tan(angleC * Math.PI / 180) * height / 2;
            ps[3].X += Math.Tan(angleC * Math.PI / 180) * height / 2;

            // Corner 2 follows corners 1 and 3, which keeps the right edge vertical and the top
            // edge horizontal whatever the angles.
            ps[2].X = ps[1].X;
            ps[2].Y = ps[3].Y;

            return ps;
        }

        /// <summary>
        /// pE and pC stay null on the early returns, beams set only pE and columns only pC. No
        /// flags or all four flags return the plain rectangle and skip SortClockwise.
        /// </summary>
        public static List<PointD> CreateContour(double width, double height, double c, double e, double columnBoundsX, double columnBoundsY, double angleE, double angleC, bool isLeft, bool isRight, bool isUp, bool isBottom, out PointD pE, out PointD pC)
        {
            var lE = Math.Tan(angleE * Math.PI / 180) * width / 2;
            var lC = Math.Tan(angleC * Math.PI / 180) * height / 2;



            var ps = CreateContour(width, height);

            pC = null;
            pE = null;


            PointD p1 = new PointD();
            PointD p2 = new PointD();
            PointD p3 = new PointD();
            PointD p4 = new PointD();

            if (!(isUp || isBottom || isLeft || isRight))
            {
                return ps;
            }
            else if (isUp && isBottom && isLeft && isRight)
            {
                return ps;
            }
            //上梁 或 下梁
            else if ((isUp || isBottom) && (!isLeft && !isRight))
            {
                if (isBottom)
                {
                    lE = -lE;
                }

                pE = new PointD(0, ps[0].Y);

                p1 = new PointD(pE.X - width / 2, pE.Y + lE);
                p2 = new PointD(pE.X + width / 2, pE.Y - lE);


                // The top edge sits at the higher bottom corner plus height. With width 4, height
                // 2 and angleE 45, p1 is about (-2,1), p2 about (2,-3) and the top is at y 3.
                var h = Math.Max(p1.Y + height, p2.Y + height);

                p4 = new PointD(p1.X, h);
                p3 = new PointD(p2.X, h);
                ps[0] = p1;
                ps[1] = p2;
                ps[2] = p3;
                ps[3] = p4;

                if (isBottom)
                {
                    // Negating Y moves the top corners to the smaller-Y side, and the two swaps
                    // put those corners back at indices 0 and 1.
                    ps.ForEach(p => p.Y = -p.Y);

                    //将顺序反转
                    ps.switchIndex(0, 3);
                    ps.switchIndex(1, 2);

                }
            }
            //左柱 或 右柱
            else if ((isLeft || isRight) && (!isUp && !isBottom))
            {
                // Columns repeat the beam logic along X, with pC at the middle of the left edge.
                // Right columns negate the tilt and then every X.
                if (isRight)
                {
                    lC = -lC;
                }

                pC = new PointD(ps[0].X, 0);
                p1 = new PointD(pC.X - lC, pC.Y - height / 2);
                p4 = new PointD(pC.X + lC, pC.Y + height / 2);

                var w = Math.Max(p1.X + width, p4.X + width);

                p2 = new PointD(w, p1.Y);
                p3 = new PointD(w, p4.Y);
                ps[0] = p1;
                ps[1] = p2;
                ps[2] = p3;
                ps[3] = p4;

                if (isRight)
                {
                    ps.ForEach(p => p.X = -p.X);
                }
            }
            //左上 左下 右下 右上
            else
            {


                // Reached when at least one of up/bottom and one of left/right is set, but not all
                // four. In the two-flag case, slopes are negated for up-right and bottom-left,
                // which the matrices below mirror on one axis.
                if ((isUp && isRight) || (isBottom && isLeft))
                {

                    angleC *= -1;
                    angleE *= -1;
                }


                p1 = ps[0];

                var l0 = c + columnBoundsX / 2;
                var r0 = e + columnBoundsY / 2;


                pE = new PointD(p1.X + l0, p1.Y);
                pC = new PointD(p1.X, p1.Y + r0);

                p2 = new PointD(pE.X + (width - l0), pE.Y - Math.Tan(angleE * Math.PI / 180) * (width - l0));
                p4 = new PointD(pC.X + Math.Tan(angleC * Math.PI / 180) * (height - r0), pC.Y + (height - r0));

                // Corner 0 becomes Geo.CutLines of the lines pE–p2 and pC–p4, and corner 2 is
                // squared off against p2 and p4.
                p1 = Geo.CutLines(pE, p2, pC, p4);
                p3 = new PointD(p2.X, p4.Y);

                ps[0] = p1;
                ps[1] = p2;
                ps[2] = p3;
                ps[3] = p4;

                var m = new Nullable<Matrix>();

                // (-1,0,0,-1) is a 180° turn about the origin, (1,0,0,-1) negates Y and (-1,0,0,1)
                // negates X. Up-left gets no matrix, and bottom-right is tested first.
                if (isBottom && isRight)
                {
                    m = new Matrix(-1, 0, 0, -1, 0, 0);
                }
                else if (isBottom && isLeft)
                {
                    m = new Matrix(1, 0, 0, -1, 0, 0);
                }
                else if (isUp && isRight)
                {
                    m = new Matrix(-1, 0, 0, 1, 0, 0);
                }

                if (m.HasValue)
                {
                    ps.ForEach(p => m.Value.Transform(p));
                    m.Value.Transform(pE);
                    m.Value.Transform(pC);
                }
            }
            return ps.SortClockwise();
        }

        /// <summary>
        /// Equal indexes leave the list unchanged, and an out-of-range index throws from the list
        /// indexer.
        /// </summary>
        public static void switchIndex<T>(this List<T> list, int index1, int index2)
        {
            var t = list[index1];
            list[index1] = list[index2];
            list[index2] = t;
        }
    }
}
