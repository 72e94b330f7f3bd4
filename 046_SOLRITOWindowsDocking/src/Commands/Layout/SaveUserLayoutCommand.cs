using System;
using System.IO;
using SellaVia.Common;
using SOLRITO.Windows.Docking.Config;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    /// <summary>
    /// Saves the dock's layout as the user's layout (Docking.xml in the roaming application data),
    /// replacing an earlier one; LoadUserLayoutCommand loads it.
    /// </summary>
    internal class SaveUserLayoutCommand : AbstractCommand<RadDocking>
    {
        private readonly IConfigFilePathProvider m_configFilePathProvider = new AppDataConfigFileProvider();

        public override bool CanExecute(RadDocking parameter)
        {
            return parameter != null;
        }

        public override void Execute(RadDocking parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }

            Directory.CreateDirectory(Path.GetDirectoryName(m_configFilePathProvider.ConfigFilePath));
            using (FileStream stream = File.Open(m_configFilePathProvider.ConfigFilePath, FileMode.Create, FileAccess.Write))
            {
                parameter.SaveLayout(stream);
            }
        }
    }
}
