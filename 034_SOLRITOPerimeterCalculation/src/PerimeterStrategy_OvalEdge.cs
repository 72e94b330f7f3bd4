/*
 * Builds the outline, offset by ls, of an oval with one side cut off by a straight edge, as an
 * IPerimeter made of line and arc sections. Every cut is built by the top-cut builders.
 * CreatePerimeter_EdgeTop picks one of three of them by which side of the oval is longer and, for
 * a taller oval, by the sign of the edge angle. The bottom, left and right cuts reuse that top-cut
 * result and turn its vectors by 180°, 90° or 270°. Before building, the left and right cuts swap
 * the shared model's x/x1 with y/y1 and move EdgeY into EdgeX, then put them back.
 */
using System;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation
{
    /// <summary>
    /// Builds the outline of an oval with one side cut off by a straight edge; only EdgeType Edge
    /// and exactly one of EdgeX or EdgeY are handled, otherwise null.
    /// </summary>
    class PerimeterStrategy_OvalEdge : PerimeterStrategy_Base
    {
        public PerimeterStrategy_OvalEdge() : base()
        {

        }

        /// <summary>
        /// ls is the offset distance; every builder adds it to half the short side of the oval to
        /// get the arc radius.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            if ((model as OvalModel) == null)
                    return null;
            var mm = model as OvalModel;

            if (mm.EdgeType != EEdgeType.Edge)
                return null;

            // EdgeX Positive or Negative selects the top or bottom cut; EdgeY Negative or Positive
            // selects the left or right cut. Any other combination falls through to null.
            if ((mm.EdgeX != null) && (mm.EdgeY == null) && mm.EdgeX.Direction == EMathDirection.Positive)
                return CreatePerimeter_EdgeTop(mm, ls);
            if ((mm.EdgeX != null) && (mm.EdgeY == null) && mm.EdgeX.Direction == EMathDirection.Negative)
                return CreatePerimeter_EdgeBottom(mm, ls);
            if ((mm.EdgeY != null) && (mm.EdgeX == null) && mm.EdgeY.Direction == EMathDirection.Negative)
                return CreatePerimeter_EdgeLeft(mm, ls);
            if ((mm.EdgeY != null) && (mm.EdgeX == null) && mm.EdgeY.Direction == EMathDirection.Positive)
                return CreatePerimeter_EdgeRight(mm, ls);

            return null;
        }


        private IPerimeter CreatePerimeter_EdgeTop(OvalModel model, double ls)
        {
            var mm = model;

            if (mm == null)
                return null;


            // A taller oval (y larger) has its arc centers on the Y axis and is split between two
            // builders at edge angle zero. An oval with x at least y, a circle included, goes to
            // the horizontal builder.
            if (mm.y > mm.x)
            {
                if (model.EdgeX.Angle < 0.0)
                    return CreatePerimeter_EdgeTop_B_GT_A_ALFA_LT_NULL(model, ls);
                return CreatePerimeter_EdgeTop_B_GT_A_ALFA_GE_NULL(model, ls);
            }

            return CreatePerimeter_EdgeTop_A_GE_B(model, ls);
        }

        /// <summary>
        /// Horizontal oval: two arcs of radius r around (±teX, 0) joined by the bottom straight,
        /// with each side run going from its arc to its foot on the edge line. Example: x=10, y=6,
        /// ls=1 gives teX=2 and r=4; at angle 0 the left side starts at (-6,0) on the circle around
        /// (-2,0) and runs to (-6, 3+|EdgeX.r|).
        /// </summary>
        private IPerimeter CreatePerimeter_EdgeTop_A_GE_B(OvalModel model, double ls)
        {
            var mm = model;

            if (mm == null)
                return null;

            var perimeter = new Perimeter();
            var minx = mm.x / 2.0;
            var miny = mm.y / 2.0;

            // If x matches x1 within 0.0001, the bottom is one straight between the centers;
            // otherwise it is drawn as two pieces of length rectX, one from each end.
            var b_x_y_squre = (Math.Abs(mm.x - mm.x1) < 0.0001);
            var b_y_y_squre = Math.Abs(mm.y - mm.y1) < 0.0001;

            var isEdge = false;

            var maxx = mm.x;
            var maxy = mm.y;
            var rectX = (mm.x1 - mm.y) / 2;

            // Half the difference of the sides, which is the distance of each arc center from the
            // origin.
            var teX = Math.Abs(mm.x - mm.y) / 2.0;
            if (maxy > maxx)
            {
                maxx = mm.y;
                maxy = mm.x;
                rectX = (mm.y1 - mm.x) / 2;
            }
            // Half the short side plus ls, so the outline lies ls outside the oval's rounded ends.
            var r = maxy / 2.0 + ls;

            Vector2D p1 = null;
            Vector2D p2 = null;

            // The edge line passes through a point |EdgeX.r| above the top of the oval (miny is
            // half of y) and through a second point 100 further along X, turned about the first by
            // EdgeX.Angle.
            var edgePointp = new Vector2D(0.0, miny + Math.Abs(model.EdgeX.r));
            var edgePointp2 = new Vector2D(100.0, miny + Math.Abs(model.EdgeX.r));
            edgePointp2.RotateAt(model.EdgeX.Angle, edgePointp);


            // For a tilted edge, a point just past the arc center is tested, on the left for a
            // negative angle and on the right otherwise. If IsPointOnRightSide reports false, the
            // original line is kept in p1/p2 for the trim. The working line is then pushed along
            // its perpendicular to 1000 beyond that point, so the side runs are placed against the
            // pushed line.
            if (model.EdgeX.Angle != 0.0)
            {
                var shiftPoint = model.EdgeX.Angle < 0.0 ? new Vector2D(teX + 0.001, 0.0) : new Vector2D(-teX - 0.001, 0.0);
                if (!VectorGeo.IsPointOnRightSide(edgePointp, edgePointp2, shiftPoint))
                {
                    isEdge = true;
                    p1 = edgePointp;
                    p2 = edgePointp2;
                    var checkPoint = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, shiftPoint);
                    var shiftVector = shiftPoint - checkPoint;
                    var dl = shiftVector.Length + 1000.0;
                    shiftVector.Normalize();
                    shiftVector *= dl;
                    edgePointp += shiftVector;
                    edgePointp2 += shiftVector;
                }
            }


            // Point on the unoffset left arc (radius maxy/2 around (-teX,0)) in the direction
            // opposite the edge angle. d is that unit direction, so p + d*ls lands on the offset
            // arc.
            var p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.Negate();
            p.X = p.X - teX;

            var d = new Vector2D(1.0, 0.0);
            d.Rotate(model.EdgeX.Angle);
            d.Negate();

            var np2 = p + d * ls;
            // np1 is the foot of the perpendicular from np2 to the edge line, so each side run
            // meets the edge at a right angle.
            var np1 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np2);
            var l = new LineSection(np1.X, np1.Y, np2.X, np2.Y);
            perimeter.Sections.Add(l);
            // The left arc runs from the direction of d round to 270°, the bottom of the outline.
            var section = new ArcSection(-teX, 0.0, r, d.Angle, 90.0+180.0);
            perimeter.Sections.Add(section);

            if (b_x_y_squre)
            {
                l = new LineSection(new Vector2D(-teX, -r), new Vector2D(teX, -r));
                perimeter.Sections.Add(l);
            }
            else
            {

                l = new LineSection(new Vector2D(teX - rectX, -r), new Vector2D(teX, -r));
                perimeter.Sections.Add(l);
                l = new LineSection(new Vector2D(-teX, -r), new Vector2D(-teX + rectX, -r));
                perimeter.Sections.Add(l);
            }

            // Mirror of the left side: the point on the right arc in the direction of the edge
            // angle; d is negated back to that direction below.
            p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.X = p.X + teX;


            d.Negate();
            np2 = p + d * ls;
            np1 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np2);
            // This run is added before its arc and goes from the edge toward the arc's start
            // point.
            l = new LineSection(np1.X, np1.Y, np2.X, np2.Y);
            perimeter.Sections.Add(l);

            section = new ArcSection(teX, 0.0, r, 270.0,  d.Angle);
            perimeter.Sections.Add(section);

            if (isEdge)
            {
                // The trim gets the original edge line as a point and a direction, not the pushed
                // copy.
                perimeter = TrimPerimeterOnEdge(perimeter, p1, p2 - p1);
            }

            return perimeter;
        }


        /// <summary>
        /// Taller oval with edge angle zero or above: arc centers at (0, ±teX). The left run goes
        /// from the edge down to the lower arc's point opposite the edge angle, and the lower arc
        /// then turns to 0°. Example: x=6, y=10, ls=1 gives teX=2 and r=4; at angle 0 the left run
        /// ends at (-4,-2).
        /// </summary>
        private IPerimeter CreatePerimeter_EdgeTop_B_GT_A_ALFA_GE_NULL(OvalModel model, double ls)
        {

            var mm = model;

            if (mm == null)
                return null;

            var perimeter = new Perimeter();
            var minx = mm.x / 2.0;
            var miny = mm.y / 2.0;

            var b_x_y_squre = (Math.Abs(mm.x - mm.x1) < 0.0001);
            var b_y_y_squre = Math.Abs(mm.y - mm.y1) < 0.0001;

            var maxx = mm.y;
            var maxy = mm.x;
            var rectX = (mm.y1 - mm.x) / 2;

            var teX = Math.Abs(mm.x - mm.y) / 2.0;
            if (maxy > maxx)
            {
                maxx = mm.y;
                maxy = mm.x;
                rectX = (mm.y1 - mm.x) / 2;
            }
            var r = maxy / 2.0 + ls;

            // Same edge line as the horizontal builder: |EdgeX.r| above half of y, turned by
            // EdgeX.Angle.
            var edgePointp = new Vector2D(0.0, miny + Math.Abs(model.EdgeX.r));
            var edgePointp2 = new Vector2D(100.0, miny + Math.Abs(model.EdgeX.r));
            edgePointp2.RotateAt(model.EdgeX.Angle, edgePointp);

            var p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.Negate();
            p.Y = p.Y - teX;

            var d = new Vector2D(1.0, 0.0);
            d.Rotate(model.EdgeX.Angle);
            d.Negate();

            var np1 = p + d * ls;
            var np2 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np1);
            var l = new LineSection(np2.X, np2.Y, np1.X, np1.Y);
            perimeter.Sections.Add(l);


            var section = new ArcSection(0.0, -teX, r, d.Angle, 0.0);
            perimeter.Sections.Add(section);

           
            p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.Y = p.Y + teX;

            d.Negate();
            np1 = p + d * ls;
            np2 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np1);

            // For a tilted edge the right side is made of three sections: the straight x=r between
            // the centers, the upper arc from 0° to the edge direction, and the run to the edge.
            // At angle zero that arc would be empty and both straights lie on x=r, so one line
            // from the edge foot down to (r, -teX) replaces them.
            if (Math.Abs(model.EdgeX.Angle) > 0.001)
            {
                l = new LineSection(r, -teX, r, teX);
                perimeter.Sections.Add(l);
                section = new ArcSection(0.0, teX, r, 0.0, d.Angle);
                perimeter.Sections.Add(section);
                l = new LineSection(np2.X, np2.Y, np1.X, np1.Y);
                perimeter.Sections.Add(l);
            }
            else
            {
                l = new LineSection(np2.X, np2.Y, np2.X, -teX);
                perimeter.Sections.Add(l);
            }
            return perimeter;

        }

        /// <summary>
        /// Taller oval with a negative edge angle. The left run starts on the upper arc, opposite
        /// the edge direction, and goes down the left straight x=-r. The lower arc then turns from
        /// 180° to EdgeX.Angle, and a run goes from the lower arc's point in the edge direction up
        /// to the edge.
        /// </summary>
        private IPerimeter CreatePerimeter_EdgeTop_B_GT_A_ALFA_LT_NULL(OvalModel model, double ls)
        {
            var mm = model;

            if (mm == null)
                return null;

            var perimeter = new Perimeter();
            var minx = mm.x / 2.0;
            var miny = mm.y / 2.0;

            var b_x_y_squre = (Math.Abs(mm.x - mm.x1) < 0.0001);
            var b_y_y_squre = Math.Abs(mm.y - mm.y1) < 0.0001;

            var maxx = mm.y;
            var maxy = mm.x;
            var rectX = (mm.y1 - mm.x) / 2;

            var teX = Math.Abs(mm.x - mm.y) / 2.0;
            if (maxy > maxx)
            {
                maxx = mm.y;
                maxy = mm.x;
                rectX = (mm.y1 - mm.x) / 2;
            }
            var r = maxy / 2.0 + ls;

            var edgePointp = new Vector2D(0.0, miny + Math.Abs(model.EdgeX.r));
            var edgePointp2 = new Vector2D(100.0, miny + Math.Abs(model.EdgeX.r));
            edgePointp2.RotateAt(model.EdgeX.Angle, edgePointp);

            var p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.Negate();
            p.Y = p.Y + teX;

            var d = new Vector2D(1.0, 0.0);
            d.Rotate(model.EdgeX.Angle);
            d.Negate();

            var np1 = p + d * ls;
            var np2 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np1);
            var l = new LineSection(np2.X, np2.Y, np1.X, np1.Y);
            perimeter.Sections.Add(l);

            // The short upper arc from the run's start to 180° is added only for a tilt above
            // 0.001; for a smaller tilt the run already ends next to 180°.
            if (Math.Abs(model.EdgeX.Angle) > 0.001)
            {
                var section = new ArcSection(0.0, teX, r, d.Angle, 180.0);
                perimeter.Sections.Add(section);
            }

            l = new LineSection(-r, teX, -r, -teX);
            perimeter.Sections.Add(l);

            var section2 = new ArcSection(0.0, -teX, r, 180.0, model.EdgeX.Angle);
            perimeter.Sections.Add(section2);

            p = new Vector2D(maxy / 2.0, 0.0);
            p.Rotate(model.EdgeX.Angle);
            p.Y = p.Y - teX;


            d.Negate();
            np1 = p + d * ls;
            np2 = VectorGeo.GetPlumbPointOnLine(edgePointp, edgePointp2, np1);

            l = new LineSection(np2.X, np2.Y, np1.X, np1.Y);
            perimeter.Sections.Add(l);

            return perimeter;
        }




        /// <summary>
        /// Builds the top-cut outline and turns it 180° about the origin with the matrix
        /// (-1,0,0,-1). Each line's direction, start and end, and each arc's center, start and end,
        /// are passed to Extensions.TransformVector2D; the sections stay in the order the top
        /// builder made them.
        /// </summary>
        private IPerimeter CreatePerimeter_EdgeBottom(OvalModel model, double ls)
        {
            var result = CreatePerimeter_EdgeTop(model, ls);
            var trans = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);

            foreach (var v in result.Sections)
            {
                if (v as ILineSection != null)
                {
                    var l = v as ILineSection;
                    Extensions.TransformVector2D(trans, l.DirectionVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
                else if (v as IArcSection != null)
                {
                    var l = v as IArcSection;
                    Extensions.TransformVector2D(trans, l.CenterVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
            }

            return result;
        }

        private IPerimeter CreatePerimeter_EdgeLeft(OvalModel model, double ls)
        {
            // The shared model is changed in place for the build: EdgeY moves into EdgeX and the
            // x/x1 pair swaps with y/y1, so the top builder sees the cut on top of a transposed
            // oval. Afterwards y takes x, which still holds the old y, before x gets tx back; that
            // order restores both pairs.
            var edgeY = model.EdgeY;
            model.EdgeX = edgeY;
            model.EdgeY = null;
            var tx = model.x;
            var tx1 = model.x1;

            model.x = model.y;
            model.x1 = model.y1;

            model.y = tx;
            model.y1 = tx1;

            var result = CreatePerimeter_EdgeTop(model, ls);

            model.EdgeX = null;
            model.EdgeY = edgeY;
            model.y = model.x;
            model.y1 = model.x1;

            model.x = tx;
            model.x1 = tx1;

            var trans = System.Windows.Media.Matrix.Identity;
            // A quarter turn maps (0,1) to (-1,0), which moves the cut from the top to the left
            // side.
            trans.Rotate(90);

            foreach (var v in result.Sections)
            {
                 if (v as ILineSection != null)
                {
                    var l = v as ILineSection;
                    Extensions.TransformVector2D(trans, l.DirectionVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
                else if (v as IArcSection != null)
                {
                    var l = v as IArcSection;
                    Extensions.TransformVector2D(trans, l.CenterVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
            }

            return result;
        }



        private IPerimeter CreatePerimeter_EdgeRight(OvalModel model, double ls)
        {
            // Same transposed build and restore as the left cut, done on the shared model.
            var edgeY = model.EdgeY;
            model.EdgeX = edgeY;
            model.EdgeY = null;
            var tx = model.x;
            var tx1 = model.x1;

            model.x = model.y;
            model.x1 = model.y1;

            model.y = tx;
            model.y1 = tx1;

            var result = CreatePerimeter_EdgeTop(model, ls);

            model.EdgeX = null;
            model.EdgeY = edgeY;
            model.y = model.x;
            model.y1 = model.x1;

            model.x = tx;
            model.x1 = tx1;

            var trans = System.Windows.Media.Matrix.Identity;
            trans.Rotate(90);

            // Combining the 180° turn with the quarter turn gives three quarters, which maps (0,1)
            // to (1,0) and puts the cut on the right side.
            trans = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0) * trans;
            foreach (var v in result.Sections)
            {
                if (v as ILineSection != null)
                {
                    var l = v as ILineSection;
                    Extensions.TransformVector2D(trans, l.DirectionVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
                else if (v as IArcSection != null)
                {
                    var l = v as IArcSection;
                    Extensions.TransformVector2D(trans, l.CenterVector);
                    Extensions.TransformVector2D(trans, l.StartVector);
                    Extensions.TransformVector2D(trans, l.EndVector);
                }
            }

            return result;
        }

    }
}
