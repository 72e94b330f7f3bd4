/*
 * Restores the docking layout from the saved layout file whose path an IConfigFilePathProvider
 * supplies. CanExecute checks three things: a docking control is given, the file exists and the
 * inner content command can run. Execute then loads the layout from the file, fills the host
 * windows through SetContentForHostWindowsCommand and finally sets the pane headers.
 */
using SOLRITO.Windows.Docking.Config;
using SOLRITO.Windows.Docking.Controllers;
using SellaVia.Common;
using System;
using System.IO;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    internal class LoadCurrentLayoutCommand : AbstractLayoutCommand
    {
        private readonly IConfigFilePathProvider m_configFilePathProvider;
        private readonly AbstractCommand<RadDocking> m_setContentCommand;

        public LoadCurrentLayoutCommand(LayoutController layoutController, IConfigFilePathProvider configFilePathProvider) : base(layoutController)
        {
            if (configFilePathProvider == null)
            {
                throw new ArgumentNullException("configFilePathProvider");
            }

            m_configFilePathProvider = configFilePathProvider;
            // Built once per command over the same LayoutController, so CanExecute and Execute
            // both use one content command.
            m_setContentCommand = new SetContentForHostWindowsCommand(m_layoutController);
        }

        public override bool CanExecute(RadDocking parameter)
        {
            // Execute does not repeat these checks, and File.Open throws when the file is missing,
            // so callers should ask CanExecute first.
            return (parameter != null) && (File.Exists(m_configFilePathProvider.ConfigFilePath)) && (m_setContentCommand.CanExecute(parameter));
        }

        public override void Execute(RadDocking parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }

            using (FileStream fileStream = File.Open(m_configFilePathProvider.ConfigFilePath, FileMode.Open, FileAccess.Read))
            {
                parameter.LoadLayout(fileStream);
                fileStream.Close();
            }

            // Content and headers are applied only after LoadLayout, so they act on the panes that
            // the loaded layout produced.
            m_setContentCommand.Execute(parameter);

            var command = new SetDockPanelHeaderCommand();
            if (command.CanExecute(parameter))
            {
                command.Execute(parameter);
            }
        }
    }
}
