/*
 * Drives a 3×3 grid of column cells and four edge markers from the shared Position model. Each
 * cell is White or Red and each edge is Hidden or Visible. The constructor and
 * ModelPropertyChanged both call setColumnColor and then setEdgeVisibility. These read
 * Position.Common.UnitCase and the four Column.IsEdge flags, overwrite the backing fields and
 * raise PropertyChanged for every exposed property. The properties are read-only, so the view
 * learns of new values only through those notifications.
 */
#region Using Directives

using System.Windows;
using System.Windows.Media;

#endregion

namespace SOLRITO.ViewModel
{
  public class OeDetailLoadInputGraphicViewModel : ViewModelBase
  {
    #region private fields

    /// <summary>
    /// These starting values matter only for a UnitCase outside 1 to 9, because setColumnColor then
    /// assigns nothing and the cells keep their last colours.
    /// </summary>
    private Color columnTopLeftColor = Colors.White;
    private Color columnTopMiddleColor = Colors.White;
    private Color columnTopRightColor = Colors.White;
    private Color columnMiddleLeftColor = Colors.White;
    private Color columnMiddleMiddleColor = Colors.White;
    private Color columnMiddleRightColor = Colors.White;
    private Color columnBottomLeftColor = Colors.White;
    private Color columnBottomMiddleColor = Colors.White;
    private Color columnBottomRightColor = Colors.White;

    /// <summary>
    /// Edges start Hidden; an unmatched UnitCase leaves them at whatever setEdgeVisibility last
    /// assigned.
    /// </summary>
    private Visibility edgeTopVisiblity = Visibility.Hidden;
    private Visibility edgeLeftVisiblity = Visibility.Hidden;
    private Visibility edgeRightVisiblity = Visibility.Hidden;
    private Visibility edgeBottomVisiblity = Visibility.Hidden;

    #endregion

    #region public constructors

    /// <summary>
    /// Reads Position.Common.UnitCase right away, so Position must already be usable when this view
    /// model is constructed.
    /// </summary>
    public OeDetailLoadInputGraphicViewModel()
    {
      setColumnColor();
      setEdgeVisibility();
    }

    #endregion

    #region public properties

    /// <summary>
    /// The getters have no setters; the view picks up changes only through the notifications raised
    /// at the end of setColumnColor.
    /// </summary>
    public Color columnTopLeft_Color => columnTopLeftColor;
    public Color columnTopMiddle_Color => columnTopMiddleColor;
    public Color columnTopRight_Color => columnTopRightColor;
    public Color columnMiddleLeft_Color => columnMiddleLeftColor;
    public Color columnMiddleMiddle_Color => columnMiddleMiddleColor;
    public Color columnMiddleRight_Color => columnMiddleRightColor;
    public Color columnBottomLeft_Color => columnBottomLeftColor;
    public Color columnBottomMiddle_Color => columnBottomMiddleColor;
    public Color columnBottomRight_Color => columnBottomRightColor;

    public Visibility edgeTop_Visibility => edgeTopVisiblity;
    public Visibility edgeLeft_Visibility => edgeLeftVisiblity;
    public Visibility edgeRight_Visibility => edgeRightVisiblity;
    public Visibility edgeBottom_Visibility => edgeBottomVisiblity;

    #endregion

    #region ViewModelBase methods

    /// <summary>
    /// Any of these five names rebuilds the whole graphic. Every colour and edge property is
    /// re-notified even when only one flag changed; other names are ignored.
    /// </summary>
    public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
    {
      switch (e.PropertyName)
      {
        case "Common.UnitCase":
        case "Column.IsEdgeUp":
        case "Column.IsEdgeDown":
        case "Column.IsEdgeLeft":
        case "Column.IsEdgeRight":
          setColumnColor();
          setEdgeVisibility();
          
          break;
      }
    }

    #endregion

    #region private methods

    private void setColumnColor()
    {
      // Cases 1 and 5 mark only the centre cell regardless of the edge flags; the other cases mark
      // border cells chosen by the flags.
      switch (Position.Common.UnitCase)
      {
        case 1:
        case 5:
          columnTopLeftColor = Colors.White;
          columnTopMiddleColor = Colors.White;
          columnTopRightColor = Colors.White;
          columnMiddleLeftColor = Colors.White;
          columnMiddleMiddleColor = Colors.Red;
          columnMiddleRightColor = Colors.White;
          columnBottomLeftColor = Colors.White;
          columnBottomMiddleColor = Colors.White;
          columnBottomRightColor = Colors.White;
          break;
        // Example: IsEdgeUp true and IsEdgeDown false turn only the top-middle cell Red; with both
        // false, every cell stays White.
        case 2:
          columnTopLeftColor = Colors.White;
          columnTopMiddleColor = Position.Geometry.Column.IsEdgeUp ? Colors.Red : Colors.White;
          columnTopRightColor = Colors.White;
          columnMiddleLeftColor = Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Colors.White;
          columnBottomLeftColor = Colors.White;
          columnBottomMiddleColor = Position.Geometry.Column.IsEdgeDown ? Colors.Red : Colors.White;
          columnBottomRightColor = Colors.White;
          break;
        // Only the two middle-row side cells follow IsEdgeLeft and IsEdgeRight; the centre and
        // both the top and bottom rows stay White.
        case 3:
          columnTopLeftColor = Colors.White;
          columnTopMiddleColor = Colors.White;
          columnTopRightColor = Colors.White;
          columnMiddleLeftColor = Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnBottomLeftColor = Colors.White;
          columnBottomMiddleColor = Colors.White;
          columnBottomRightColor = Colors.White;
          break;
        // A corner needs two flags. IsEdgeUp and IsEdgeRight both true make only the top-right
        // cell Red, while IsEdgeUp alone marks no cell.
        case 4:
          columnTopLeftColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnTopMiddleColor = Colors.White;
          columnTopRightColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnMiddleLeftColor = Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Colors.White;
          columnBottomLeftColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnBottomMiddleColor = Colors.White;
          columnBottomRightColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          break;
        // Each flag independently marks the middle cell of its own side. With all four true, the
        // four edge-middle cells are Red around a White centre.
        case 6:
          columnTopLeftColor = Colors.White;
          columnTopMiddleColor = Position.Geometry.Column.IsEdgeUp ? Colors.Red : Colors.White;
          columnTopRightColor = Colors.White;
          columnMiddleLeftColor = Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnBottomLeftColor = Colors.White;
          columnBottomMiddleColor = Position.Geometry.Column.IsEdgeDown ? Colors.Red : Colors.White;
          columnBottomRightColor = Colors.White;
          break;
        // Cases 7 and 8 assign exactly what case 4 does.
        case 7:
          columnTopLeftColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnTopMiddleColor = Colors.White;
          columnTopRightColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnMiddleLeftColor = Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Colors.White;
          columnBottomLeftColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnBottomMiddleColor = Colors.White;
          columnBottomRightColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          break;
        case 8:
          columnTopLeftColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnTopMiddleColor = Colors.White;
          columnTopRightColor = Position.Geometry.Column.IsEdgeUp && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnMiddleLeftColor = Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Colors.White;
          columnBottomLeftColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnBottomMiddleColor = Colors.White;
          columnBottomRightColor = Position.Geometry.Column.IsEdgeDown && Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          break;
        // Case 9 assigns exactly what case 6 does.
        case 9:
          columnTopLeftColor = Colors.White;
          columnTopMiddleColor = Position.Geometry.Column.IsEdgeUp ? Colors.Red : Colors.White;
          columnTopRightColor = Colors.White;
          columnMiddleLeftColor = Position.Geometry.Column.IsEdgeLeft ? Colors.Red : Colors.White;
          columnMiddleMiddleColor = Colors.White;
          columnMiddleRightColor = Position.Geometry.Column.IsEdgeRight ? Colors.Red : Colors.White;
          columnBottomLeftColor = Colors.White;
          columnBottomMiddleColor = Position.Geometry.Column.IsEdgeDown ? Colors.Red : Colors.White;
          columnBottomRightColor = Colors.White;
          break;
      }

      // Raised after the switch in every case, including a UnitCase that matched no branch.
      OnPropertyChanged(nameof(columnTopLeft_Color));
      OnPropertyChanged(nameof(columnTopMiddle_Color));
      OnPropertyChanged(nameof(columnTopRight_Color));
      OnPropertyChanged(nameof(columnMiddleLeft_Color));
      OnPropertyChanged(nameof(columnMiddleMiddle_Color));
      OnPropertyChanged(nameof(columnMiddleRight_Color));
      OnPropertyChanged(nameof(columnBottomLeft_Color));
      OnPropertyChanged(nameof(columnBottomMiddle_Color));
      OnPropertyChanged(nameof(columnBottomRight_Color));
    }

    private void setEdgeVisibility()
    {
      // Uses the same grouping as setColumnColor for 1/5, 2 and 3, but 4, 6, 7, 8 and 9 share one
      // branch here.
      switch (Position.Common.UnitCase)
      {
        case 1:
        case 5:
          edgeTopVisiblity = Visibility.Hidden;
          edgeLeftVisiblity = Visibility.Hidden;
          edgeRightVisiblity = Visibility.Hidden;
          edgeBottomVisiblity = Visibility.Hidden;
          break;
        case 2:
          // Example: IsEdgeUp and IsEdgeDown both true show the top and bottom edges, while left
          // and right stay Hidden whatever their flags say.
          edgeTopVisiblity = Position.Geometry.Column.IsEdgeUp ? Visibility.Visible : Visibility.Hidden;
          edgeLeftVisiblity = Visibility.Hidden;
          edgeRightVisiblity = Visibility.Hidden;
          edgeBottomVisiblity = Position.Geometry.Column.IsEdgeDown ? Visibility.Visible : Visibility.Hidden;
          break;
        case 3:
          edgeTopVisiblity = Visibility.Hidden;
          edgeLeftVisiblity = Position.Geometry.Column.IsEdgeLeft ? Visibility.Visible : Visibility.Hidden;
          edgeRightVisiblity = Position.Geometry.Column.IsEdgeRight ? Visibility.Visible : Visibility.Hidden;
          edgeBottomVisiblity = Visibility.Hidden;
          break;
        case 4:
        case 6:
        case 7:
        case 8:
        case 9:
          // Each edge follows its own flag. So in case 4, IsEdgeUp alone makes the top edge
          // Visible even though setColumnColor turns no corner Red.
          edgeTopVisiblity = Position.Geometry.Column.IsEdgeUp ? Visibility.Visible : Visibility.Hidden;
          edgeLeftVisiblity = Position.Geometry.Column.IsEdgeLeft ? Visibility.Visible : Visibility.Hidden;
          edgeRightVisiblity = Position.Geometry.Column.IsEdgeRight ? Visibility.Visible : Visibility.Hidden;
          edgeBottomVisiblity = Position.Geometry.Column.IsEdgeDown ? Visibility.Visible : Visibility.Hidden;
          break;
      }

      // Notified unconditionally so the view re-reads all four edges, even if none changed.
      OnPropertyChanged(nameof(edgeTop_Visibility));
      OnPropertyChanged(nameof(edgeLeft_Visibility));
      OnPropertyChanged(nameof(edgeRight_Visibility));
      OnPropertyChanged(nameof(edgeBottom_Visibility));
    }

    #endregion
  }
}
