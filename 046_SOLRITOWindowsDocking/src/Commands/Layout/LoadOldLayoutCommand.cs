using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Windows.Docking.Config;
using SOLRITO.Windows.Docking.Controllers;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    /// <summary>
    /// Goes back to the layout last saved in the local layout file: Layout.xml in CSM mode,
    /// Mb.Layout.xml in the other modes.
    /// </summary>
    internal class LoadOldLayoutCommand : LoadCurrentLayoutCommand
    {
        public LoadOldLayoutCommand(LayoutController layoutController)
            : base(layoutController, HdbData.StartProgramMode == ProgramMode.CSM ? (IConfigFilePathProvider)new LocalAppDataConfigFileProvider() : new MbLayoutFileProvider())
        { }
    }
}
