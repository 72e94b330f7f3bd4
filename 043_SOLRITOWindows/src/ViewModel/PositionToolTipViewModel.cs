using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The tool tip of a position in the project explorer: its name and design code.
    /// </summary>
    public class PositionToolTipViewModel
    {
        public PositionToolTipViewModel(HDBPosition position)
        {
            Position = position;
        }

        public HDBPosition Position { get; }

        public string Text => Position?.Text;

        public string DesignCode => Position?.Common.DesignCode;
    }
}
