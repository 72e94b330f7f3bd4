using SOLRITO.Windows.Docking.Config;
using SOLRITO.Windows.Docking.Controllers;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    /// <summary>
    /// Loads the layout the user saved (Docking.xml in the roaming application data), when there is
    /// one.
    /// </summary>
    internal class LoadUserLayoutCommand : LoadCurrentLayoutCommand
    {
        public LoadUserLayoutCommand(LayoutController layoutController)
            : base(layoutController, new AppDataConfigFileProvider())
        { }
    }
}
