/*
 * Builds a prism mesh by extruding a flat outline. setContour picks a rectangle, an L-shape or a
 * stadium from GeoType, Width and Depth, multiplies the points by scale and hands them to netGen
 * as its Contour. Triangulate then reads netGen's triangle indices, points and contour, divides
 * coordinates by scale, and extrudes the shape between Y = +Height/2 and -Height/2, mapping
 * outline X to world X and outline Y to world Z. The two methods share state only through netGen,
 * and Triangulate never calls setContour itself, so it draws whatever triangulation netGen holds
 * at that moment.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using SellaVia.NetGen;
using System;
using System.Linq;
using System.Windows;
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Petzold.Media3D;

namespace SOLRITO.Graphic3D.NetGen
{
    public class PolyMeshNetGenBox : MeshNetGenBox
    {
        /// <summary>
        /// Defaults to Box; changes are routed to Petzold's MeshGeneratorBase.PropertyChanged.
        /// </summary>
        public static readonly DependencyProperty GeoTypeProperty =
    DependencyProperty.Register("GeoType", typeof(GeoType), typeof(PolyMeshNetGenBox), new PropertyMetadata(GeoType.Box, Petzold.Media3D.MeshGeneratorBase.PropertyChanged));


        public GeoType GeoType
        {
            get { return (GeoType)GetValue(GeoTypeProperty); }
            set { SetValue(GeoTypeProperty, value); }
        }

        /// <summary>
        /// Accepts only values above zero; the unboxing cast throws InvalidCastException if obj is
        /// not a boxed int.
        /// </summary>
        private static bool ValidateDivisions(object obj)
        {
            return (int)obj > 0;
        }

        protected override void setContour(DependencyPropertyChangedEventArgs e)
        {
            double degreeToRadian = Math.PI / 180;

            // Degrees between arc points in the Oval case: 180 / 6 gives 30 points per round end.
            int angle = 6;

            // Stays empty if GeoType matches none of the three cases, since the switch has no
            // default.
            List<PointD> contours = new List<PointD>();
            double longLb, shortLb;
            //矩形------------------------------------
            switch (GeoType)
            {
                // Corners go counterclockwise in the XY plane, starting at the -X, -Y corner.
                case GeoType.Box:
                    contours.Add(new PointD(-Width / 2, -Depth / 2));
                    contours.Add(new PointD(Width / 2, -Depth / 2));
                    contours.Add(new PointD(Width / 2, Depth / 2));
                    contours.Add(new PointD(-Width / 2, Depth / 2));
                    break;
                case GeoType.Edge:

                    // With equal sides the L formula would collapse onto the square's corners and
                    // repeat points, so the square is listed directly.
                    if (Width == Depth)
                    {
                        contours.Add(new PointD(-Width / 2, -Depth / 2));
                        contours.Add(new PointD(Width / 2, -Depth / 2));
                        contours.Add(new PointD(Width / 2, Depth / 2));
                        contours.Add(new PointD(-Width / 2, Depth / 2));
                    }
                    else
                    {
                        // L-shape inside a square of side longLb. For Width 10 and Depth 4 the
                        // points are (1,-5), (5,-5), (5,5), (-5,5), (-5,1), (1,1). That gives one
                        // arm along X and one along Y, each shortLb = 4 wide and longLb = 10 long,
                        // whichever of Width and Depth is larger.
                        longLb = Math.Max(Width, Depth);
                        shortLb = Math.Min(Width, Depth);
                        contours.Add(new PointD(longLb / 2 - shortLb, -longLb / 2));
                        contours.Add(new PointD(longLb / 2, -longLb / 2));
                        contours.Add(new PointD(longLb / 2, longLb / 2));
                        contours.Add(new PointD(-longLb / 2, longLb / 2));
                        contours.Add(new PointD(-longLb / 2, longLb / 2 - shortLb));
                        contours.Add(new PointD(longLb / 2 - shortLb, longLb / 2 - shortLb));
                    }
                    break;

                case GeoType.Oval:
                    // Here the round-end centres sit at ±longLb/2 with radius shortLb/2, where longLb
                    // is the straight length between centres, so the outline spans the longer side along X.
                    longLb = Math.Max(Width, Depth) - Math.Min(Width, Depth);
                    // For Width 10 and Depth 4: longLb is 6 and shortLb is 4, so corners 1 and 2
                    // are (-3,-2) and (3,-2) along the bottom straight edge.
                    shortLb = Math.Min(Width, Depth);
                    //1
                    contours.Add(new PointD(-longLb / 2, -shortLb / 2));
                    //2
                    contours.Add(new PointD(longLb / 2, -shortLb / 2));
                    //---2-3

                    int startAngle = -90;
                    // The exclusive bound stops at i = 84, so the right arc adds 30 points from
                    // (longLb/2, -shortLb/2) round to just short of the top. The next Add supplies
                    // the top-left corner (-longLb/2, shortLb/2).
                    int endAngle = 90;
                    int step = angle;

                    for (int i = startAngle; i < endAngle; i += step)
                    {
                        //椭圆圆心2
                        PointD ovalCenter = new PointD(longLb / 2, 0);
                        //椭圆长半轴
                        double longHalfShcale = shortLb / 2;
                        //椭圆短半轴
                        double shortHalfShcale = shortLb / 2;
                        // Both half-axes are shortLb/2, so the arc is a circle of that radius. X
                        // is offset from the arc centre, while Y needs no offset because the
                        // centre lies on Y = 0.
                        double x1 = longHalfShcale * Math.Cos(degreeToRadian * i);
                        double y1 = shortHalfShcale * Math.Sin(degreeToRadian * i);
                        contours.Add(new PointD(ovalCenter.X + x1, y1));
                    }

                    //3
                    contours.Add(new PointD(-longLb / 2, shortLb / 2));
                    //---3-1

                    startAngle = 90;
                    // The left arc runs from 90° to 264° through negative X, from the top-left
                    // corner down to just before (-longLb/2, -shortLb/2); the outline then closes
                    // back to the first point.
                    endAngle = 270;
                    step = angle;

                    for (int i = startAngle; i < endAngle; i += step)
                    {
                        //椭圆圆心1
                        PointD ovalCenter = new PointD(-longLb / 2, 0);
                        //椭圆长半轴
                        double longHalfShcale = shortLb / 2;
                        //椭圆短半轴
                        double shortHalfShcale = shortLb / 2;
                        double x1 = longHalfShcale * Math.Cos(degreeToRadian * i);
                        double y1 = shortHalfShcale * Math.Sin(degreeToRadian * i);
                        contours.Add(new PointD(ovalCenter.X + x1, y1));
                    }
                    break;
            }

            // Every point is multiplied by scale before netGen sees it, and Triangulate divides by
            // the same factor. So scale must stay the same between the two calls and must not be
            // 0.
            for (int i = 0; i < contours.Count; i++)
            {
                contours[i] = new PointD(contours[i].X * scale, contours[i].Y * scale, contours[i].Z * scale);
            }

            // Triangulate later reads this outline back through netGen.Contour to build the side
            // walls.
            netGen.Contour = contours;
        }




        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {



            // Clearing first makes each call replace the mesh rather than add to it.
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();
            Point3D p1, p2, p3;
            // TraingleIndices is read in triples, one triangle each; a count that is not a
            // multiple of 3 would make i + 1 or i + 2 run past the end and throw.
            for (int i = 0; i < netGen.TraingleIndices.Count; i += 3)
            {
                int p1Index, p2Index, p3Index;
                p1Index = netGen.TraingleIndices[i];
                p2Index = netGen.TraingleIndices[i + 1];
                p3Index = netGen.TraingleIndices[i + 2];

                // Outline X becomes world X and outline Y becomes world Z, at the top height;
                // dividing by scale undoes the scaling done in setContour.
                p1 = new Point3D((double)netGen.Points[p1Index].X / scale, Height / 2, (double)netGen.Points[p1Index].Y / scale);
                p2 = new Point3D((double)netGen.Points[p2Index].X / scale, Height / 2, (double)netGen.Points[p2Index].Y / scale);
                p3 = new Point3D((double)netGen.Points[p3Index].X / scale, Height / 2, (double)netGen.Points[p3Index].Y / scale);

                Point3D p4, p5, p6;
                // The same triangle is repeated at the bottom height, and the two caps get
                // opposite flags in createTriangel.
                p4 = new Point3D((double)netGen.Points[p1Index].X / scale, -Height / 2, (double)netGen.Points[p1Index].Y / scale);
                p5 = new Point3D((double)netGen.Points[p2Index].X / scale, -Height / 2, (double)netGen.Points[p2Index].Y / scale);
                p6 = new Point3D((double)netGen.Points[p3Index].X / scale, -Height / 2, (double)netGen.Points[p3Index].Y / scale);

                //Top surface
                createTriangel(p1, p2, p3, false, vertices, normals, indices, textures);
                //Bottom surface
                createTriangel(p4, p5, p6, true, vertices, normals, indices, textures);
            }
            //Generate Side
            for (int i = 0; i < netGen.Contour.Count; i++)
            {
                //第三边设置为第一个点
                int firstIndex = i;
                // The last contour point pairs with index 0, so the wall closes the loop with no
                // gap.
                int secondIndex = i + 1 < netGen.Contour.Count ? i + 1 : 0;
                Point3D top1 = new Point3D((double)netGen.Contour[firstIndex].X / scale, Height / 2, (double)netGen.Contour[firstIndex].Y / scale);
                Point3D top2 = new Point3D((double)netGen.Contour[secondIndex].X / scale, Height / 2, (double)netGen.Contour[secondIndex].Y / scale);

                Point3D bottom1 = new Point3D(top1.X, -Height / 2, top1.Z);

                // Each outline edge becomes a wall quad split into two triangles, (top1, top2,
                // bottom1) and (top2, bottom1, bottom2), passed with opposite flags.
                createTriangel(top1, top2, bottom1, true, vertices, normals, indices, textures);

                Point3D bottom2 = new Point3D(top2.X, -Height / 2, top2.Z);

                createTriangel(top2, bottom1, bottom2, false, vertices, normals, indices, textures);
            }

        }
        /// <summary>
        /// Freezable requires a new instance of the concrete type for cloning.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new PolyMeshNetGenBox();
        }

    }
}
