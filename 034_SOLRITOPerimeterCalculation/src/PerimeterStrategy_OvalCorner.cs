/*
 * Builds the outline of an oval-shaped model's corner from line and arc sections, with arcs
 * centered at (arcR, 0) or (-arcR, 0). CreatePerimeter picks one of four corners from the
 * directions of EdgeX and EdgeY, and only the top-left shape is built directly. That shape is
 * straight when both edge angles are within 0.1; otherwise a slanting version is built, with cut
 * lines tilted by those angles. The longer of the model's x and y is laid along X, and a closing
 * reflection turns the shape back when y is the longer. The other three corners reuse the top-left
 * result, negating edge angles on the shared model during that call where needed, then mirroring
 * or half-turning every section vector.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_OvalCorner : PerimeterStrategy_Base
    {
        public PerimeterStrategy_OvalCorner()
        { 
            
        }
        

        #region ## 介面 ##
        /// <summary>
        /// Returns null when the model is not an OvalModel, is not a corner, lacks either edge, or
        /// has no matching direction pair.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            OvalModel NewModel = model as OvalModel;
            if (NewModel == null)
                return null;

            if (NewModel.EdgeType != EEdgeType.Corner)
                return null;

            // EdgeX Positive with EdgeY Negative is top-left, both Positive top-right, both
            // Negative bottom-left, and EdgeX Negative with EdgeY Positive bottom-right; a null
            // edge fails every test and the method returns null.
            if (NewModel.EdgeX != null && NewModel.EdgeY != null && NewModel.EdgeX.Direction == EMathDirection.Positive && NewModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerTopLeft(NewModel, ls);
            }

            else if (NewModel.EdgeX != null && NewModel.EdgeY != null && NewModel.EdgeX.Direction == EMathDirection.Positive && NewModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerTopRight(NewModel, ls);
            }
            else if (NewModel.EdgeY != null && NewModel.EdgeX != null && NewModel.EdgeX.Direction == EMathDirection.Negative && NewModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerBottomLeft(NewModel, ls);
            }
            else if (NewModel.EdgeY != null && NewModel.EdgeX != null && NewModel.EdgeX.Direction == EMathDirection.Negative && NewModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerBottomRight(NewModel, ls);
            }

            return null;
        }
        #endregion

        #region ## 建立 ##

        /// <summary>
        /// When either edge angle exceeds 0.1 in magnitude, the slanting builder is used; otherwise
        /// this draws one top line, one arc and one right line with no tilt.
        /// </summary>
        private IPerimeter CreatePerimeter_CornerTopLeft(OvalModel model, double ls)
        {

            //若為傾斜型則繪製傾斜版
            if (Math.Abs(model.EdgeX.Angle) > 0.1 || Math.Abs(model.EdgeY.Angle) > 0.1)
                return this.CreatePerimeter_SlantingCornerTopLeft(model, ls);


            Perimeter Perimeter = new Perimeter();
            double x = model.x;
            double y = model.y;
            double yR1 = (model.x1 - model.y) / 2;
            // arcR is half the difference of the two sizes and is the same whichever size is
            // larger, e.g. x = 10 and y = 4 give 3; because arcR + y / 2 = x / 2, the arc ends
            // exactly on the right line.
            double arcR = Math.Abs(model.x - model.y) / 2;
            double car_X_r= model.EdgeX.r;
            double car_Y_r = model.EdgeY.r;

            // 如果 y > x，則交換 x 和 y
            if (y > x)
            {
                // After the swap, x holds the larger size and each edge extension follows its new
                // axis, so the rest of the method can treat the shape as wider than it is tall.
                x = model.y;
                y = model.x;
                yR1 = (model.y1 - model.x) / 2;
                arcR = Math.Abs(model.x - model.y) / 2;
                car_X_r = model.EdgeY.r;
                car_Y_r = model.EdgeX.r;
            }

            double coreX = x / 2;
            double coreY = y / 2;


            // ## 上方LineSection與ArcSection###########################################
            {
                double lineY = -(coreY + ls);

                // The top line lies ls outside the top edge and starts car_Y_r past the left end;
                // with x = 10, y = 4, ls = 1 and car_Y_r = 2 it runs from (-7, -3) to (3, -3).
                LineSection LineSection = new LineSection(-coreX - car_Y_r, lineY, arcR, lineY);
                Perimeter.Sections.Add(LineSection);

                // The arc has radius coreY + ls about (arcR, 0) and runs from -90 to 0 degrees,
                // joining (3, -3) to (6, 0) in that example, which is where the right line begins.
                ArcSection ArcSection = new ArcSection(arcR, 0, coreY + ls, -90, 0);
                Perimeter.Sections.Add(ArcSection);
            }

            // ## 右側 LineSection ###################
            double tmpX = coreX + ls;
            {

                // The right line starts on the arc center's row at x = coreX + ls and extends
                // car_X_r past the bottom edge; with car_X_r = 3 it ends at (6, 5).
                LineSection LineSection = new LineSection(tmpX, 0, tmpX, coreY + car_X_r);

                Perimeter.Sections.Add(LineSection);
            }

            // 如果 y > x，進行矩陣變換，旋轉90度
            if (model.y > model.x)
            {
                // Under WPF's row-vector rule, a 90-degree rotation followed by the Y mirror maps
                // (x, y) to (-y, -x), a reflection across the line y = -x; e.g. (6, 0) becomes (0,
                // -6), which puts the long side back along Y.
                System.Windows.Media.Matrix trans = System.Windows.Media.Matrix.Identity;
                trans.Rotate(90);
                trans *= new System.Windows.Media.Matrix(1, 0, 0, -1, 0, 0);

                foreach (ISection ISection in Perimeter.Sections)
                {
                    if (ISection is ILineSection)
                    {
                        LineSection LineSection = ISection as LineSection;
                        Extensions.TransformVector2D(trans, LineSection.DirectionVector);
                        Extensions.TransformVector2D(trans, LineSection.StartVector);
                        Extensions.TransformVector2D(trans, LineSection.EndVector);
                    }
                    else if (ISection is IArcSection)
                    {
                        ArcSection ArcSection = ISection as ArcSection;

                        Extensions.TransformVector2D(trans, ArcSection.CenterVector);
                        Extensions.TransformVector2D(trans, ArcSection.StartVector);
                        Extensions.TransformVector2D(trans, ArcSection.EndVector);

                        // 交換 ArcSection 的起點和終點
                        double tmpX2 = ArcSection.StartVector.X;
                        // This reflection reverses the arc's turning sense, which is why its ends
                        // are swapped.
                        double tmpY = ArcSection.StartVector.Y;
                        ArcSection.StartVector.X = ArcSection.EndVector.X;
                        ArcSection.StartVector.Y = ArcSection.EndVector.Y;
                        ArcSection.EndVector.X = tmpX2;
                        ArcSection.EndVector.Y = tmpY;
                    }
                }
            }

            return Perimeter;

        }


        /// <summary>
        /// 畫傾斜左上角
        /// </summary>
        private IPerimeter CreatePerimeter_SlantingCornerTopLeft(OvalModel model, double ls)
        {
            Perimeter Perimeter = new Perimeter();
            double x = model.x;
            double y = model.y;
            double yR1 = (model.x1 - model.y) / 2;
            double arcR = Math.Abs(model.x - model.y) / 2;
            double car_X_r = model.EdgeX.r;
            double car_Y_r = model.EdgeY.r;
            double x_Angle = model.EdgeX.Angle;
            double y_Angle = model.EdgeY.Angle;
            bool il1 = false;


            //交換是為了方便運算斜率
            if (y > x)
            {
                x = model.y;
                y = model.x;
                yR1 = (model.y1 - model.x) / 2;
                arcR = Math.Abs(model.x - model.y) / 2;
                car_X_r = model.EdgeY.r;
                car_Y_r = model.EdgeX.r;
                // The angles trade places and change sign along with the sizes, because the
                // closing reflection across y = -x both swaps the axes and reverses rotation
                // sense.
                x_Angle = -model.EdgeY.Angle;
                y_Angle = -model.EdgeX.Angle;
            }

            double coreX = x / 2;
            double coreY = y / 2;
            // stdLength is the radius of every arc in this shape, the half-height plus ls, e.g. 4
            // / 2 + 1 = 3.
            double stdLength = y / 2 + ls;

            LineSection tmpLineSection;
            ArcSection tmpArcSection;




            //設定傾斜線路外側
            Vector2D A = null;
            Vector2D B = null;
            // AB0 to AB100 is the cut line for the right side: it starts horizontal at y = coreY +
            // |car_X_r| through x = 0 and is then turned about AB0 by x_Angle.
            Vector2D AB0 = new Vector2D(0, coreY + Math.Abs(car_X_r));
            Vector2D AB100 = new Vector2D(100, coreY + Math.Abs(car_X_r));

            AB100.RotateAt(x_Angle, AB0);


            //計算是否錯誤的轉角換邊
            if (x_Angle < 0)
            {

                // For a negative x_Angle, a test point just right of the arc center is checked
                // against the cut line; if IsPointOnRightSide reports false, the original line is
                // kept in A and B and the working line is moved.
                Vector2D v2aTest = new Vector2D(arcR + 0.001, 0);

                if (!VectorGeo.IsPointOnRightSide(AB0, AB100, v2aTest))
                {

                    il1 = true;
                    A = AB0;
                    B = AB100;

                    // The working line is shifted along the perpendicular from the line to the
                    // test point by that distance plus 1000, e.g. a gap of 2 becomes a shift of
                    // 1002, so the test point ends up well behind the moved line.
                    Vector2D tV2Plumb = VectorGeo.GetPlumbPointOnLine(AB0, AB100, v2aTest);
                    Vector2D tV2PV = v2aTest - tV2Plumb;

                    double tV2PVLen = tV2PV.Length + 1000;
                    tV2PV.Normalize();
                    tV2PV *= tV2PVLen;

                    AB0 += tV2PV;
                    AB100 += tV2PV;
                }


            }


            //計算外側起始堆放法線
            Vector2D AB110 = new Vector2D(y / 2, 0);
            // AB110 is the point at angle x_Angle on the circle of radius y / 2 + ls about (arcR,
            // 0); at angle 0 it is (coreX + ls, 0), the same right-line start as the straight
            // version.
            AB110.Rotate(x_Angle);
            AB110.X += arcR;
            Vector2D AB120 = new Vector2D(ls, 0);

            AB120.Rotate(x_Angle);
            AB110 += AB120;

            // AB2 is the foot of the perpendicular from AB110 onto the cut line, so the right-side
            // line meets that line square instead of running vertical.
            Vector2D AB2 = VectorGeo.GetPlumbPointOnLine(AB0, AB100, AB110);



            //計算內側起始堆放法線
            Vector2D CD0 = new Vector2D(-coreX - Math.Abs(car_Y_r), 0);
            // CD0 to CD100 is the left cut line: it starts vertical at x = -coreX - |car_Y_r| and
            // is then turned about CD0 by y_Angle.
            Vector2D CD100 = new Vector2D(-coreX - Math.Abs(car_Y_r), 100);

            CD100.RotateAt(y_Angle, CD0);


            UnitVector2D CD10 = new UnitVector2D(CD100 - CD0);





            // At or below zero y_Angle, CD11 is the point on the circle of radius y / 2 + ls about
            // (-arcR, 0), opposite the direction 90 + y_Angle; with x = 10, y = 4, ls = 1, car_Y_r
            // = 2 and y_Angle = 0, CD11 is (-3, -3) and its foot CD2 is (-7, -3), the straight
            // version's top-line start.
            if (y_Angle <= 0)
            {
                Vector2D CD11 = new Vector2D(y / 2, 0);
                CD11.Rotate(90 + y_Angle);
                CD11.Negate();
                CD11.X -= arcR;

                Vector2D CD12 = new Vector2D(1, 0);
                CD12.Rotate(90 + y_Angle);
                CD12.Negate();
                CD11 += CD12 * ls;


                Vector2D CD2 = VectorGeo.GetPlumbPointOnLine(CD0, CD100, CD11);

                tmpLineSection = new LineSection(CD2.X, CD2.Y, CD11.X, CD11.Y);
                Perimeter.Sections.Add(tmpLineSection);

                // The left arc ends at 270 degrees, the top of the left circle, where the flat top
                // line begins at (-arcR, -stdLength).
                tmpArcSection = new ArcSection(-arcR, 0, stdLength, CD12.Angle, 270);
                Perimeter.Sections.Add(tmpArcSection);

                // The flat top joins the tops of both circles, e.g. (-3, -3) to (3, -3).
                tmpLineSection = new LineSection(new Vector2D(-arcR, -stdLength), new Vector2D(arcR, -stdLength));
                Perimeter.Sections.Add(tmpLineSection);

                // The right arc runs from its top at -90 degrees round to x_Angle and ends at
                // AB110.
                tmpArcSection = new ArcSection(arcR, 0, stdLength, -90, x_Angle);
                Perimeter.Sections.Add(tmpArcSection);
            }
            else
            {
                // With a positive y_Angle there is no left arc and no flat top: CD11 lies on the
                // right circle about (arcR, 0) at angle -90 + y_Angle, and a single arc carries on
                // from there to x_Angle.
                Vector2D CD11 = new Vector2D(y / 2, 0);
                CD11.Rotate(-90 + y_Angle);
                CD11.X += arcR;

                Vector2D CD12 = new Vector2D(ls, 0);
                CD12.Rotate(-90 + y_Angle);
                CD11 += CD12;



                Vector2D CD2 = VectorGeo.GetPlumbPointOnLine(CD0, CD100, CD11);
                tmpLineSection = new LineSection(CD2.X, CD2.Y, CD11.X, CD11.Y);

                Perimeter.Sections.Add(tmpLineSection);

                tmpArcSection = new ArcSection(arcR, 0, stdLength, -90 + y_Angle, x_Angle);
                Perimeter.Sections.Add(tmpArcSection);
            }

            // The right-side line is added last, from its foot on the cut line to AB110 on the
            // right circle.
            tmpLineSection = new LineSection(AB2.X, AB2.Y, AB110.X, AB110.Y);
            Perimeter.Sections.Add(tmpLineSection);

            // The outline is trimmed only when the cut line was moved, and the trim uses the
            // original line through A with direction B - A.
            if (il1)
            {
                Perimeter = TrimPerimeterOnEdge(Perimeter, A, B - A);
            }


            // 如果 y > x，進行矩陣變換，旋轉90度
            if (model.y > model.x)
            {
                // This is the same reflection as in the straight version: it returns a tall
                // model's shape to its own orientation, and arc ends are swapped for the same
                // reason.
                System.Windows.Media.Matrix trans = System.Windows.Media.Matrix.Identity;
                trans.Rotate(90);
                trans *= new System.Windows.Media.Matrix(1, 0, 0, -1, 0, 0);

                foreach (ISection ISection in Perimeter.Sections)
                {
                    if (ISection is ILineSection)
                    {
                        tmpLineSection = ISection as LineSection;
                        Extensions.TransformVector2D(trans, tmpLineSection.DirectionVector);
                        Extensions.TransformVector2D(trans, tmpLineSection.StartVector);
                        Extensions.TransformVector2D(trans, tmpLineSection.EndVector);
                    }
                    else if (ISection is IArcSection)
                    {
                        ArcSection tmpArcSection2 = ISection as ArcSection;
                        Extensions.TransformVector2D(trans, tmpArcSection2.CenterVector);
                        Extensions.TransformVector2D(trans, tmpArcSection2.StartVector);
                        Extensions.TransformVector2D(trans, tmpArcSection2.EndVector);

                        // 交換 ArcSection 的起點和終點
                        double tmpX = tmpArcSection2.StartVector.X;
                        double tmpY = tmpArcSection2.StartVector.Y;
                        tmpArcSection2.StartVector.X = tmpArcSection2.EndVector.X;
                        tmpArcSection2.StartVector.Y = tmpArcSection2.EndVector.Y;
                        tmpArcSection2.EndVector.X = tmpX;
                        tmpArcSection2.EndVector.Y = tmpY;
                    }
                }
            }

            return Perimeter;
        }


        /// <summary>
        /// 畫右上角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerTopRight(OvalModel model, double ls)
        {
            // The angles are negated on the shared model for this call and restored after it; a
            // mirror reverses rotation sense, so building with negated angles leaves the mirrored
            // slant turned the same way as the model's.
            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;

            IPerimeter Perimeter = this.CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;


            // (x, y) becomes (-x, y), a mirror across the Y axis.
            System.Windows.Media.Matrix trans = new System.Windows.Media.Matrix(-1, 0, 0, 1, 0, 0);

            foreach (ISection ISection in Perimeter.Sections)
            {

                if (ISection is ILineSection)
                {
                    ILineSection LineSection = ISection as ILineSection;
                    Extensions.TransformVector2D(trans, LineSection.DirectionVector);
                    

                    Extensions.TransformVector2D(trans, LineSection.StartVector);
                    Extensions.TransformVector2D(trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {


                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(trans, ArcSection.EndVector);


                    // Mirrored arcs have their start and end swapped, as after the top-left
                    // builder's reflection.
                    double tmpX = ArcSection.StartVector.X;
                    double tmpY = ArcSection.StartVector.Y;
                    ArcSection.StartVector.X = ArcSection.EndVector.X;
                    ArcSection.StartVector.Y = ArcSection.EndVector.Y;
                    ArcSection.EndVector.X = tmpX;
                    ArcSection.EndVector.Y = tmpY;
                }
            }


            return Perimeter;
        }


        /// <summary>
        /// 畫左下角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerBottomLeft(OvalModel model, double ls)
        {
            // Both angles are negated for this call and then restored, because the mirror below
            // reverses their sense, as in the top-right path.
            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;

            IPerimeter Perimeter = CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;

            // (x, y) becomes (x, -y), a mirror across the X axis.
            System.Windows.Media.Matrix trans = new System.Windows.Media.Matrix(1, 0, 0, -1, 0, 0);

            foreach (ISection ISection in Perimeter.Sections)
            {
                if (ISection is ILineSection)
                {
                    ILineSection LineSection = ISection as ILineSection;
                    Extensions.TransformVector2D(trans, LineSection.DirectionVector);
                    Extensions.TransformVector2D(trans, LineSection.StartVector);
                    Extensions.TransformVector2D(trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {

                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(trans, ArcSection.EndVector);

                    // This mirror also reverses the arc's sense, so its ends are swapped.
                    double tmpX = ArcSection.StartVector.X;
                    double tmpY = ArcSection.StartVector.Y;
                    ArcSection.StartVector.X = ArcSection.EndVector.X;
                    ArcSection.StartVector.Y = ArcSection.EndVector.Y;
                    ArcSection.EndVector.X = tmpX;
                    ArcSection.EndVector.Y = tmpY;
                }
            }

            return Perimeter;
        }


        /// <summary>
        /// 畫右下角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerBottomRight(OvalModel model, double ls)
        {
            IPerimeter Perimeter = CreatePerimeter_CornerTopLeft(model, ls);

            // A half turn, (x, y) to (-x, -y), keeps rotation sense, so the angles are used as
            // given and the arc ends stay in place.
            System.Windows.Media.Matrix trans = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);

            foreach (ISection ISection in Perimeter.Sections)
            {
                if (ISection is ILineSection)
                {

                    ILineSection LineSection = ISection as ILineSection;
                    Extensions.TransformVector2D(trans, LineSection.DirectionVector);
                    Extensions.TransformVector2D(trans, LineSection.StartVector);
                    Extensions.TransformVector2D(trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {


                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(trans, ArcSection.EndVector);
                }
            }



            return Perimeter;
        }

        #endregion
    }
}
