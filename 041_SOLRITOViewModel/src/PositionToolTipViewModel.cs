namespace SOLRITO.ViewModel
{
    using SOLRITO.Project;

    /// <summary>
    /// The tool tip of a position in the project explorer (PositionToViewModelConverter): the
    /// position it tells of.
    /// </summary>
    public class PositionToolTipViewModel
    {
        public PositionToolTipViewModel(HDBPosition position)
        {
            Position = position;
        }

        public HDBPosition Position { get; }
    }
}
