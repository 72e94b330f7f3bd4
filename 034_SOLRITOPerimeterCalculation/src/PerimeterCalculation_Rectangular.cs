/*
 * Builds offset outlines of rectangular footprints as lists of line and arc sections, each pushed
 * out from the rectangle's sides by the distance ls. Coordinates are centred on the rectangle, so
 * the full sizes x and y are halved into x0 and y0. The edge strategy handles a rectangle lying at
 * one edge. Its dispatcher picks a side from which of EdgeX and EdgeY is set and from that edge's
 * direction. Every side is made by building the top case and then rotating all section vectors
 * about the origin. A tilted top edge is handled by clipping the outline against a rotated line,
 * and the internal strategy offsets and rounds all four sides.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation {
  /// <summary>
  /// Produces the outline for a rectangle whose EdgeType is Edge: the side on the edge stays open
  /// and the other three sides are offset by ls.
  /// </summary>
  internal class PerimeterStrategy_RectangularEdge : PerimeterStrategy_Base {
    public PerimeterStrategy_RectangularEdge() { }
    public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls) {
      // Returns null unless the model is a RectangleModel of edge type Edge; it also returns null
      // when both or neither of EdgeX and EdgeY are set, or when the direction is neither Positive
      // nor Negative.
      if (!(model is RectangleModel rectangleModel) ||
          rectangleModel.EdgeType != EEdgeType.Edge
        ) {
        return null;
      }
      // EdgeX positive maps to top and negative to bottom; EdgeY negative maps to left and
      // positive to right.
      if (rectangleModel.EdgeX != null &&
          rectangleModel.EdgeY == null &&
          rectangleModel.EdgeX.Direction == EMathDirection.Positive
        ) {
        return CreatePerimeter_EdgeTop(rectangleModel, ls);
      }
      if (rectangleModel.EdgeX != null &&
          rectangleModel.EdgeY == null &&
          rectangleModel.EdgeX.Direction == EMathDirection.Negative
        ) {
        return CreatePerimeter_EdgeBottom(rectangleModel, ls);
      }
      if (rectangleModel.EdgeY != null &&
          rectangleModel.EdgeX == null &&
          rectangleModel.EdgeY.Direction == EMathDirection.Negative
        ) {
        return CreatePerimeter_EdgeLeft(rectangleModel, ls);
      }
      if (rectangleModel.EdgeY != null &&
          rectangleModel.EdgeX == null &&
          rectangleModel.EdgeY.Direction == EMathDirection.Positive
        ) {
        return CreatePerimeter_EdgeRight(rectangleModel, ls);
      }
      return null;
    }

    /// <summary>
    /// Builds the base case with the open side at +y: a bottom line at y = -(y0 + ls), flanks at x
    /// = ±(x0 + ls) running from -y0 up to y0 + EdgeX.r, and quarter arcs round the two bottom
    /// corners. The other three sides reuse this result.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeTop(RectangleModel model, double ls) {
      // An edge angle above 0.1 in magnitude goes to the slanted builder; smaller angles are
      // treated as square.
      if (System.Math.Abs(model.EdgeX.Angle) > 0.1) {
        return CreatePerimeter_SlantingEdgeTop(model, ls);
      }
      var perimeter = new Perimeter();

      double x0 = model.x / 2;
      double y0 = model.y / 2;
      // When x1 equals x within 0.0001 the bottom is one line; otherwise it is two pieces of
      // length x1/2 running in from each corner, with a gap in the middle. Example: x = 10 and x1
      // = 4 give x0 = 5 and pieces from -5 to -3 and from 3 to 5.
      bool b_x = System.Math.Abs(model.x - model.x1) < 0.0001;
      // With b_y set to true, each flank is built as a single line.
      bool b_y = true;
      LineSection sec;
      if (b_x) {
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      else {
        double x1 = model.x1 / 2;
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, -x0 + x1, y);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x0 - x1, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      if (b_y) {
        double x = -(x0 + ls);
        // Flanks reach EdgeX.r beyond y0 on the open side.
        sec = new LineSection(x, -y0, x, y0+model.EdgeX.r);
        perimeter.Sections.Add(sec);
        x = -x;
        sec = new LineSection(x, -y0, x, y0 + model.EdgeX.r);
        perimeter.Sections.Add(sec);
      }
      else {
        double y1 = model.y1 / 2;
        double x = -(x0 + ls);
        sec = new LineSection(x, -y0, x, -y0 + y1);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x, y0-y1, x, y0+ model.EdgeX.r);
        perimeter.Sections.Add(sec);

        x = -x;
        sec = new LineSection(x, -y0, x, -y0 + y1);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x, y0 - y1, x, y0 + model.EdgeX.r);
        perimeter.Sections.Add(sec);
      }
      // The arcs are centred on the bottom corners with radius ls, so they meet both the bottom
      // line and the flanks. Angles 180 to 270 cover the bottom-left quadrant and -90 to 0 the
      // bottom-right. They are skipped for ls at or below 0.0001.
      if (ls > 0.0001) {
        var arc = new ArcSection(-x0, -y0, ls, 180, 270);
        perimeter.Sections.Add(arc);
        arc = new ArcSection(x0, -y0, ls, -90, 0);
        perimeter.Sections.Add(arc);
      }

      return perimeter;
    }

    /// <summary>
    /// Builds the top case for a tilted edge. A line through v0 = (0, y0 + |r|), turned by
    /// EdgeX.Angle about v0, is the open side, and the flanks and bottom are cut back to that line.
    /// </summary>
    private IPerimeter CreatePerimeter_SlantingEdgeTop(RectangleModel model, double ls) {
      var perimeter = new Perimeter();

      double x0 = model.x / 2;
      double y0 = model.y / 2;
      bool b_x = System.Math.Abs(model.x - model.x1) < 0.0001;

      // v1 starts 100 units along x from v0; after rotation only the direction v1 - v0 matters,
      // and u keeps it as a unit vector.
      Vector2D v0 = new Vector2D(0, y0 + System.Math.Abs(model.EdgeX.r));
      Vector2D v1 = new Vector2D(100, y0 + System.Math.Abs(model.EdgeX.r));
      v1.RotateAt(model.EdgeX.Angle, v0);
      UnitVector2D u = new UnitVector2D(v1 - v0);
      // ps holds the origin and the corners bottom-left, bottom-right, top-right and top-left. ops
      // holds the foot of the perpendicular from each of these points onto the slanted line.
      var ps = new Vector2D[5] {
        new Vector2D(),
        new Vector2D(-x0, -y0),
        new Vector2D(x0, -y0),
        new Vector2D(x0, y0),
        new Vector2D(-x0, y0)
      };
      Vector2D[] ops = new Vector2D[5];
      for(int i = 0; i < 5; i++) {
        ops[i] = VectorGeo.GetPlumbPointOnLine(v0, v1, ps[i]);
      }
      // Of the two left corners, the one whose foot lies farther from the origin's foot by more
      // than 0.001 decides the left flank; a tie goes to the top-left corner. v is that foot, p is
      // the corner, and w runs from the corner to its foot.
      int index = (ops[1] - ops[0]).Length > (ops[4] - ops[0]).Length + 0.001 ? 1 : 4;
      var v = ops[index];
      var p = ps[index];
      var w = ops[index] - p;
      // a1 is the foot moved ls back along the line. b1 = a1 - w works out to p - u*ls, so segment
      // a1–b1 is perpendicular to the slanted line and lies ls from the corner.
      var a1 = v - u * ls;
      var b1 = a1 - w;
      LineSection sec;
      // Bottom-left case: if the corner passes the right-side test against the line, the flank
      // a1–b1 and an arc round the corner up to 270 degrees are added. Otherwise only the arc
      // starting at a1's direction is kept, and only when its end passes the same test.
      if (index == 1) {
        if (VectorGeo.IsPointOnRightSide(v0, v1, p)) {
          sec = new LineSection(a1.X, a1.Y, b1.X, b1.Y);
          perimeter.Sections.Add(sec);
          var arc = new ArcSection(p.X, p.Y, ls, (b1 - p).Angle, 270);
          perimeter.Sections.Add(arc);
        }
        else {
          var arc = new ArcSection(p.X, p.Y, ls, (a1 - p).Angle, 270);
          if(VectorGeo.IsPointOnRightSide(v0, v1, arc.EndVector)) {
            perimeter.Sections.Add(arc);
          }
        }
      }
      else {
        // Top-left case: the flank and the arc round the top-left corner are each added only when
        // longer than 0.001. They are followed by the full left side at x = -(x0 + ls) and the
        // bottom-left quarter arc.
        sec = new LineSection(a1.X, a1.Y, b1.X, b1.Y);
        if ((b1 - a1).Length > 0.001) {
          perimeter.Sections.Add(sec);
        }

        var arc = new ArcSection(p.X, p.Y, ls, (b1 - p).Angle, 180);
        if(arc.Angle > 0.001) {
          perimeter.Sections.Add(arc);
        }
        double x = -(x0 + ls);
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
        arc = new ArcSection(-x0, -y0, ls, 180, 270);
        perimeter.Sections.Add(arc);
      }
      // The bottom line is clipped to the slanted line: any end failing the right-side test is
      // moved to where the bottom line meets the slanted line.
      if (b_x) {
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, x0, y);
        if(!VectorGeo.IsPointOnRightSide(v0, v1, sec.StartVector)) {
          var pp = VectorGeo.GetPointOfIntersectionOfTwoLines(v0, v1 - v0, sec.StartVector, sec.EndVector - sec.StartVector);
          sec.StartVector = pp;
        }
        if (!VectorGeo.IsPointOnRightSide(v0, v1, sec.EndVector)) {
          var pp = VectorGeo.GetPointOfIntersectionOfTwoLines(v0, v1 - v0, sec.StartVector, sec.EndVector - sec.StartVector);
          sec.EndVector = pp;
        }
        perimeter.Sections.Add(sec);
      }
      else {
        double x1 = model.x1 / 2;
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, -x0 + x1, y);
        // A piece is dropped when both of its ends fail the test and is shortened when only its
        // outer end fails. The inner end is tested only when the outer one fails.
        if (!VectorGeo.IsPointOnRightSide(v0, v1, sec.StartVector)) {
          if (VectorGeo.IsPointOnRightSide(v0, v1, sec.EndVector)) {
            var pp = VectorGeo.GetPointOfIntersectionOfTwoLines(v0, v1 - v0, sec.StartVector, sec.EndVector - sec.StartVector);
            sec.StartVector = pp;
          }
          else {
            sec = null;
          }
        }
        if (sec != null) {
          perimeter.Sections.Add(sec);
        }

        sec = new LineSection(x0 - x1, y, x0, y);
        if (!VectorGeo.IsPointOnRightSide(v0, v1, sec.EndVector)) {
          if (VectorGeo.IsPointOnRightSide(v0, v1, sec.StartVector)) {
            var pp = VectorGeo.GetPointOfIntersectionOfTwoLines(v0, v1 - v0, sec.StartVector, sec.EndVector - sec.StartVector);
            sec.EndVector = pp;
          }
          else {
            sec = null;
          }
        }
        if(sec != null) {
          perimeter.Sections.Add(sec);
        }
      }
      // The right flank mirrors the left: the farther of the bottom-right and top-right feet is
      // chosen, and a1 moves forward along u instead of back.
      index = (ops[2] - ops[0]).Length > (ops[3] - ops[0]).Length + 0.001 ? 2 : 3;
      v = ops[index];
      p = ps[index];
      w = ops[index] - p;
      a1 = v + u * ls;
      b1 = a1 - w;
      if(index == 2) {
        if (VectorGeo.IsPointOnRightSide(v0, v1, p)) {
          var arc = new ArcSection(p.X, p.Y, ls, 270, (b1 - p).Angle);
          perimeter.Sections.Add(arc);
          sec = new LineSection(a1.X, a1.Y, b1.X, b1.Y);
          perimeter.Sections.Add(sec);
        }
        else {
          var arc = new ArcSection(p.X, p.Y, ls, 270, (a1 - p).Angle);
          if (VectorGeo.IsPointOnRightSide(v0, v1, arc.StartVector)) {
            perimeter.Sections.Add(arc);
          }
        }
      }
      else {
        // Top-right case: the bottom-right quarter arc and the full right side come first, then
        // the corner arc and the flank, each kept only when longer than 0.001.
        var arc = new ArcSection(x0, -y0, ls, -90, 0);
        perimeter.Sections.Add(arc);
        double x = x0 + ls;
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
        arc = new ArcSection(x0, y0, ls, 0, (b1 - p).Angle);
        if(arc.Angle > 0.001) {
          perimeter.Sections.Add(arc);
        }
        sec = new LineSection(a1.X, a1.Y, b1.X, b1.Y);
        if ((b1 - a1).Length > 0.001) {
          perimeter.Sections.Add(sec);
        }
      }
      return perimeter;
    }

    /// <summary>
    /// The top case turned 180 degrees about the origin by the matrix (-1, 0, 0, -1). The matrix is
    /// applied to each line's direction, start and end vectors and to each arc's centre, start and
    /// end vectors.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeBottom(RectangleModel model, double ls) {
      IPerimeter perimeter = CreatePerimeter_EdgeTop(model, ls);
      var matrix = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);
      foreach (var section in perimeter.Sections) {
        if (section is ILineSection) {
          var sec = section as ILineSection;
          matrix.TransformVector2D(sec.DirectionVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
        else if (section is IArcSection) {
          var sec = section as IArcSection;
          matrix.TransformVector2D(sec.CenterVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
      }
      return perimeter;
    }
    /// <summary>
    /// Temporarily rewrites the shared model: EdgeY moves to EdgeX and x/x1 trade values with y/y1,
    /// so EdgeTop lays the rectangle's y extent along x. The fields are restored before the
    /// 90-degree rotation turns the open +y side to -x.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeLeft(RectangleModel model, double ls) {
      // swap x and y
      var former = model.EdgeY;
      model.EdgeX = former;
      model.EdgeY = null;
      double x = model.x;
      double x1 = model.x1;
      model.x = model.y;
      model.x1 = model.y1;
      model.y = x;
      model.y1 = x1;
      var perimeter = CreatePerimeter_EdgeTop(model, ls);
      model.EdgeX = null;
      model.EdgeY = former;
      // model.x holds the original y at this point, so copying x into y restores y before x is
      // reset from the saved locals.
      model.y = model.x;
      model.y1 = model.x1;
      model.x = x;
      model.x1 = x1;
      var matrix = System.Windows.Media.Matrix.Identity;
      matrix.Rotate(90);
      foreach (var section in perimeter.Sections) {
        if (section is ILineSection) {
          var sec = section as ILineSection;
          matrix.TransformVector2D(sec.DirectionVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
        else if (section is IArcSection) {
          var sec = section as IArcSection;
          matrix.TransformVector2D(sec.CenterVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
      }
      return perimeter;
    }
    /// <summary>
    /// Uses the same swap and restore as the left case. A half turn is then added to the 90
    /// degrees, 270 in total, turning the open +y side to +x.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeRight(RectangleModel model, double ls) {
      // swap x and y
      var former = model.EdgeY;
      model.EdgeX = former;
      model.EdgeY = null;
      double x = model.x;
      double x1 = model.x1;
      model.x = model.y;
      model.x1 = model.y1;
      model.y = x;
      model.y1 = x1;
      var perimeter = CreatePerimeter_EdgeTop(model, ls);
      model.EdgeX = null;
      model.EdgeY = former;
      model.y = model.x;
      model.y1 = model.x1;
      model.x = x;
      model.x1 = x1;

      var matrix = System.Windows.Media.Matrix.Identity;
      matrix.Rotate(90);
      matrix = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0) * matrix;
      foreach (var section in perimeter.Sections) {
        if (section is ILineSection) {
          var sec = section as ILineSection;
          matrix.TransformVector2D(sec.DirectionVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
        else if (section is IArcSection) {
          var sec = section as IArcSection;
          matrix.TransformVector2D(sec.CenterVector);
          matrix.TransformVector2D(sec.StartVector);
          matrix.TransformVector2D(sec.EndVector);
        }
      }
      return perimeter;
    }
  }

  /// <summary>
  /// Outline for an interior rectangle: all four sides are offset by ls and all four corners are
  /// rounded. There is no edge-type check, so any RectangleModel is accepted.
  /// </summary>
  internal class PerimeterStrategy_RectangularInternal : PerimeterStrategy_Base {
    public PerimeterStrategy_RectangularInternal() { }
    public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls) {
      if (!(model is RectangleModel rectangleModel)) {
        return null;
      }

      var perimeter = new Perimeter();

      double x0 = rectangleModel.x / 2;
      double y0 = rectangleModel.y / 2;
      // Each pair of opposite sides splits into two corner pieces when its reduced length differs
      // from the full one. Example: x = 10, y = 6, x1 = 10, y1 = 2 and ls = 1 give full lines at y
      // = ±4 from -5 to 5, and side pieces at x = ±6 from -3 to -2 and from 2 to 3.
      bool b_x = System.Math.Abs(rectangleModel.x - rectangleModel.x1) < 0.0001;
      bool b_y = System.Math.Abs(rectangleModel.y - rectangleModel.y1) < 0.0001;
      LineSection sec;
      if (b_x) {
        double y = y0 + ls;
        sec = new LineSection(-x0, y, x0, y);
        perimeter.Sections.Add(sec);
        y = -y;
        sec = new LineSection(-x0, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      else {
        double x1 = rectangleModel.x1 / 2;
        double y = y0 + ls;
        sec = new LineSection(-x0, y, -x0 + x1, y);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x0 - x1, y, x0, y);
        perimeter.Sections.Add(sec);
        y = -y;
        sec = new LineSection(-x0, y, -x0 + x1, y);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x0 - x1, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      if (b_y) {
        double x = -(x0 + ls);
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
        x = -x;
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
      }
      else {
        double y1 = rectangleModel.y1 / 2;
        double x = -(x0 + ls);
        sec = new LineSection(x, -y0, x, -y0 + y1);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x, y0 - y1, x, y0);
        perimeter.Sections.Add(sec);

        x = -x;
        sec = new LineSection(x, -y0, x, -y0 + y1);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x, y0 - y1, x, y0);
        perimeter.Sections.Add(sec);
      }
      // Adds one quarter arc of radius ls per corner, each covering the quadrant that faces away
      // from the rectangle.
      if (ls > 0.0001) {
        var arc = new ArcSection(-x0, -y0, ls, 180, 270);
        perimeter.Sections.Add(arc);
        arc = new ArcSection(x0, -y0, ls, -90, 0);
        perimeter.Sections.Add(arc);
        arc = new ArcSection(x0, y0, ls, 0, 90);
        perimeter.Sections.Add(arc);
        arc = new ArcSection(-x0, y0, ls, 90, 180);
        perimeter.Sections.Add(arc);
      }

      return perimeter;
    } 
  }
}
