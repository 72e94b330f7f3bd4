using System.Collections.Generic;
using SOLRITO.Contracts;

namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// The PARTcommunity export: its wizard ticks the positions, which are kept here, and shows
    /// the parts list made of them.
    /// </summary>
    [Service]
    internal class PARTcommunityExportService : IPARTcommunityExportService
    {
        public List<IPosition> Positions { get; } = new List<IPosition>();

        public IPartsLists PartsListy { get; set; }

        /// <summary>
        /// Clears the positions and the list of an earlier run before the wizard's tree ticks them
        /// again.
        /// </summary>
        public void Show(object parameter)
        {
            Positions.Clear();
            PartsListy = null;
            new ExportWizard(parameter).ShowDialog();
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }
    }
}
