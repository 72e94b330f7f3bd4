/*
 * Builds offset outlines for a wall end at an edge, using the wall thickness as the width and the
 * length of influence as the height of a centred rectangle. Only the top case is built directly: a
 * bottom line at distance ls, split into two pieces when the reduced wall thickness differs,
 * flanks at ±(half thickness + ls), and bottom corner arcs. The bottom, left and right cases take
 * that result and rotate every section vector about the origin by 180, 90 and 270 degrees.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation {
  internal class PerimeterStrategy_Wallend : PerimeterStrategy_Base {
    public PerimeterStrategy_Wallend() { }
    public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls) {
      // Only wall ends at an edge of type Edge are handled here; any other
      // model or edge type yields null.
      if (!(model is WallendModel wallendModel) || 
          wallendModel.EdgeType != EEdgeType.Edge
        ) {
        return null;
      }
      // EdgeX positive maps to top and negative to bottom; EdgeY negative maps to left and
      // positive to right. Both or neither being set gives null.
      if (wallendModel.EdgeX != null &&
          wallendModel.EdgeY == null &&
          wallendModel.EdgeX.Direction == EMathDirection.Positive
        ) {
        return CreatePerimeter_EdgeTop(wallendModel, ls);
      }
      if (wallendModel.EdgeX != null &&
          wallendModel.EdgeY == null &&
          wallendModel.EdgeX.Direction == EMathDirection.Negative
        ) {
        return CreatePerimeter_EdgeBottom(wallendModel, ls);
      }
      if (wallendModel.EdgeY != null &&
          wallendModel.EdgeX == null &&
          wallendModel.EdgeY.Direction == EMathDirection.Negative
        ) {
        return CreatePerimeter_EdgeLeft(wallendModel, ls);
      }
      if (wallendModel.EdgeY != null &&
          wallendModel.EdgeX == null &&
          wallendModel.EdgeY.Direction == EMathDirection.Positive
        ) {
        return CreatePerimeter_EdgeRight(wallendModel, ls);
      }
      return null;
    }

    /// <summary>
    /// Flanks run only from -y0 to y0, with no extension past the open side. Example: Wallthickness
    /// = 0.3, ReducedWallthickness = 0.1 and ls = 0.05 give x0 = 0.15, bottom pieces from -0.15 to
    /// -0.1 and from 0.1 to 0.15, and flanks at x = ±0.2.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeTop(WallendModel model, double ls) {
      var perimeter = new Perimeter();

      double x0 = model.Wallthickness / 2;
      double y0 = model.LengthOfInfluence / 2;
      bool b_wallthickness = System.Math.Abs(model.Wallthickness - model.ReducedWallthickness) < 0.0001;
      // With b_Length set to true, both flanks are drawn as single lines.
      bool b_Length = true;
      LineSection sec;
      ArcSection arc;
      if (b_wallthickness) {
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      else {
        double x1 = model.ReducedWallthickness / 2;
        double y = -(y0 + ls);
        sec = new LineSection(-x0, y, -x0 + x1, y);
        perimeter.Sections.Add(sec);
        sec = new LineSection(x0-x1, y, x0, y);
        perimeter.Sections.Add(sec);
      }
      if (b_Length) {
        double x = -(x0 + ls);
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
        x = -x;
        sec = new LineSection(x, -y0, x, y0);
        perimeter.Sections.Add(sec);
      }
      // Quarter arcs of radius ls round the two bottom corners join the bottom line to the flanks;
      // as in the rectangular case they are left out when ls is zero.
      if (ls > 0) {
        arc = new ArcSection(-x0, -y0, ls, 180, 270);
        perimeter.Sections.Add(arc);
        arc = new ArcSection(x0, -y0, ls, -90, 0);
        perimeter.Sections.Add(arc);
      }

      return perimeter;
    }

    private IPerimeter CreatePerimeter_EdgeBottom(WallendModel model, double ls) {
      IPerimeter perimeter = CreatePerimeter_EdgeTop(model, ls);
      // A half turn about the origin moves the open side from +y to -y.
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
    /// Unlike the rectangular strategy, the dimensions are not swapped. After the 90-degree turn
    /// the wall thickness spans y, the length of influence spans x, and the open side faces -x.
    /// </summary>
    private IPerimeter CreatePerimeter_EdgeLeft(WallendModel model, double ls) {
      IPerimeter perimeter = CreatePerimeter_EdgeTop(model, ls);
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
    private IPerimeter CreatePerimeter_EdgeRight(WallendModel model, double ls) {
      IPerimeter perimeter = CreatePerimeter_EdgeTop(model, ls);
      var matrix = System.Windows.Media.Matrix.Identity;
      matrix.Rotate(90);
      // A half turn applied with the 90-degree rotation gives 270 degrees in total, so the open
      // side faces +x.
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
}
