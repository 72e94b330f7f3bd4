/*
 * Converts 2D line and arc sections into a polyline in the z = 0 plane and computes the point
 * rings that PathCylinderMesh joins into tube segments. Arcs become chords of at most 9 degrees,
 * each found by rotating the arc's start point about its centre with RotationZ. Rings at a joint
 * are tilted along the bisector of the two segments' normals, so that neighbouring segments share
 * a mitred end.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using Pririra.Graphic.Sections;

namespace Pririra.Graphic3D
{
    internal static class PointFactory
    {
        /// <summary>
        /// Only the first section adds its start point, because each later section is taken to
        /// begin at the previous end. Sections that are neither lines nor arcs are skipped.
        /// </summary>
        public static List<Point3D> GetPath(this List<ISection> sections)
        {
            if (sections == null)
                throw new ArgumentNullException(nameof(sections));

            var result = new List<Point3D>();

            for (int i = 0; i < sections.Count; i++)
            {
                ISection section = sections[i];

                if (typeof(ILineSection).IsAssignableFrom(section.GetType()))
                {
                    var lineSection = (ILineSection)section;
                    if (i == 0)
                        result.Add(new Point3D(lineSection.StartVector.X, lineSection.StartVector.Y, 0));
                    result.Add(new Point3D(lineSection.EndVector.X, lineSection.EndVector.Y, 0));
                }
                else if (typeof(IArcSection).IsAssignableFrom(section.GetType()))
                {
                    var arcSection = (IArcSection)section;
                    // An arc starts from the last point already collected, so an arc at index 0
                    // meets an empty list and the index -1 access throws.
                    Point3D basePoint = result[result.Count - 1];
                    // Steps are ceil(TotalAngle / 9): 90 gives 10 steps of 9, and 100 gives 12
                    // steps of about 8.33. A TotalAngle of 0 gives 0 steps, so no points are
                    // added.
                    var centerPoint = new Point3D(arcSection.CenterVector.X, arcSection.CenterVector.Y, 0);
                    //分格数为总角度-分母
                    int partition = (int)Math.Ceiling(arcSection.TotalAngle / 9);
                    //每格角度数为总角度-分格数
                    double angle = arcSection.TotalAngle / partition;

                    // Forward uses positive angles about +Z and Backward negative. Each point is
                    // rotated from basePoint by angle * j rather than step by step, so rounding
                    // does not build up.
                    switch (arcSection.Rotation)
                    {
                        case EMathRotation.Forward:
                            for (int j = 1; j <= partition; j++)
                            {
                                var cp = new Point3D(basePoint.X, basePoint.Y, basePoint.Z);
                                RotationZ(ref cp, centerPoint, angle * j);
                                // Exact Point3D equality drops any step that lands back on the
                                // start point.
                                if (!Equals(cp, basePoint))
                                    result.Add(cp);
                            }

                            break;
                        case EMathRotation.Backward:
                            for (int j = 1; j <= partition; j++)
                            {
                                var cp = new Point3D(basePoint.X, basePoint.Y, basePoint.Z);
                                RotationZ(ref cp, centerPoint, -angle * j);
                                if (!Equals(cp, basePoint))
                                    result.Add(cp);
                            }

                            break;
                        default:
                            // Any other rotation value is rejected.
                            throw new InvalidOperationException();
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// (x, y) → (y, −x) turns each direction 90° clockwise in the xy plane. The sum of the two
        /// unit normals points along their bisector, and Z is ignored. If the normals are opposite,
        /// as in a full reversal, the sum is zero and Normalize yields NaN components.
        /// </summary>
        private static Vector3D Bisector(Vector3D v1, Vector3D v2)
        {
            var vn1 = new Vector3D(v1.Y, -v1.X, 0);
            vn1.Normalize();
            var vn2 = new Vector3D(v2.Y, -v2.X, 0);
            vn2.Normalize();
            var normal = vn1 + vn2;
            normal.Normalize();
            return normal;
        }

        public static List<List<Point3D>> getCylinderPoints(Point3D? prePoint, Point3D startPoint, Point3D endPoint, Point3D? postPoint, double radius, int partition)
        {
            var p0 = new Vector3D(startPoint.X, startPoint.Y, startPoint.Z);
            var p1 = new Vector3D(endPoint.X, endPoint.Y, endPoint.Z);

            Vector3D v01 = p1 - p0;
            Vector3D v00;
            // With no neighbour, the offset is the segment direction turned clockwise, giving a
            // square end; otherwise it is the joint bisector.
            if (prePoint == null)
                v00 = new Vector3D(v01.Y, -v01.X, 0);
            else
                v00 = Bisector(new Vector3D(startPoint.X, startPoint.Y, startPoint.Z) - new Vector3D(prePoint.Value.X, prePoint.Value.Y, prePoint.Value.Z), v01);
            v00.Normalize();
            v00 *= radius;
            // Turning the offset 90° the other way gives an in-plane axis perpendicular to it.
            // With no neighbour this axis runs along the segment, so the ring is perpendicular to
            // it; with a bisector it is tilted into the mitre plane.
            var v00t = new Vector3D(v00.Y, -v00.X, 0);
            v00t *= -1;
            // v00 is now the absolute first ring point: the start point plus an offset of length
            // radius.
            v00 += p0;

            Vector3D v11;
            if (postPoint == null)
                v11 = new Vector3D(v01.Y, -v01.X, 0);
            else
                v11 = Bisector(v01, new Vector3D(postPoint.Value.X, postPoint.Value.Y, postPoint.Value.Z) - new Vector3D(endPoint.X, endPoint.Y, endPoint.Z));
            v11.Normalize();
            v11 *= radius;
            var v11t = new Vector3D(v11.Y, -v11.X, 0);
            v11t *= -1;
            v11 += p1;

            //360° / partitoon
            var quatationTemp = new Quaternion(v00t, 360d / (float)partition);

            var rotation = new Matrix3D();
            rotation.Rotate(quatationTemp);

            var newRotation = new Matrix3D();
            var points0 = new List<Point3D>();

            Vector3D vector = new Vector3D(startPoint.X, startPoint.Y, startPoint.Z);
            // m moves startPoint to the origin, newRotation turns the point, and p00 moves it
            // back. WPF multiplies row vectors, so m * R * p00 applies m first, giving a rotation
            // about an axis through startPoint.
            var p00 = new Matrix3D();
            Matrix3D m = new Matrix3D();
            p00.Translate(vector);
            vector *= -1;
            m.Translate(vector);
            var p0Temp = new Point3D(v00.X, v00.Y, v00.Z);

            for (int i = 0; i < partition; i++)
            {
                // The accumulated rotation grows before use, so point k is turned k + 1 steps. The
                // first point sits at 18° and the last at 360°, which is the original offset.
                newRotation *= rotation;
                var temp = m;
                temp = Matrix3D.Multiply(temp, newRotation);
                temp = Matrix3D.Multiply(temp, p00);
                var newPoint = Point3D.Multiply(p0Temp, temp);
                points0.Add(newPoint);
            }

            var points1 = new List<Point3D>();
            vector = new Vector3D(endPoint.X, endPoint.Y, endPoint.Z);
            // Translate and Rotate append to an existing matrix, so every matrix is reset to
            // identity before being reused for the end ring.
            p00.SetIdentity();
            p00.Translate(vector);
            vector *= -1;
            m.SetIdentity();
            m.Translate(vector);

            quatationTemp = new Quaternion(v11t, 360d / (float)partition);
            rotation.SetIdentity();
            rotation.Rotate(quatationTemp);

            newRotation.SetIdentity();

            var p1Temp = new Point3D(v11.X, v11.Y, v11.Z);

            for (int i = 0; i < partition; i++)
            {
                newRotation *= rotation;
                var temp = m;
                temp = Matrix3D.Multiply(temp, newRotation);
                temp = Matrix3D.Multiply(temp, p00);
                var newPoint = Point3D.Multiply(p1Temp, temp);
                points1.Add(newPoint);
            }

            return new List<List<Point3D>> { points0, points1 };
        }

        /// <summary>
        /// Rotates point in place about the vertical axis through m; m.Z enters only the two
        /// translations, so the point's Z is kept.
        /// </summary>
        public static void RotationZ(ref Point3D point, Point3D m, double angleInDegrees)
        {
            Vector3D vector = new Vector3D(m.X, m.Y, m.Z);

            var p = new Matrix3D();
            var t = new Matrix3D();
            p.Translate(vector);
            vector *= -1;
            t.Translate(vector);

            var matrix3D_centerRotate = new Matrix3D();
            matrix3D_centerRotate.Rotate(new Quaternion(new Vector3D(0, 0, 1), angleInDegrees));

            var temp = t;
            temp = Matrix3D.Multiply(temp, matrix3D_centerRotate);
            temp = Matrix3D.Multiply(temp, p);
            point = Point3D.Multiply(point, temp);
        }
    }
}
