using System;
using System.IO;
using SellaVia.Common;
using SOLRITO.Windows.Docking.Config;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    /// <summary>
    /// Loads a layout into the dock from the parameter: the file of an
    /// <see cref="IConfigFilePathProvider"/> or the stream of an <see cref="ILayoutStreamProvider"/>.
    /// Afterwards the panes get their content and headers, as when the saved layout is loaded.
    /// </summary>
    internal class LoadLayoutCommand : AbstractCommand<object>
    {
        private readonly RadDocking m_dock;

        public LoadLayoutCommand(RadDocking dock)
        {
            m_dock = dock;
        }

        public AbstractCommand<RadDocking> SetContentCommand { get; set; }

        /// <summary>
        /// Needs a dock and a layout: an existing file or a stream that is there.
        /// </summary>
        public override bool CanExecute(object parameter)
        {
            if (m_dock == null)
            {
                return false;
            }

            if (parameter is IConfigFilePathProvider fileProvider)
            {
                return File.Exists(fileProvider.ConfigFilePath);
            }

            if (parameter is ILayoutStreamProvider streamProvider)
            {
                using (Stream stream = streamProvider.LayoutStream)
                {
                    return stream != null;
                }
            }

            return false;
        }

        public override void Execute(object parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }

            using (Stream stream = parameter is IConfigFilePathProvider fileProvider
                ? File.Open(fileProvider.ConfigFilePath, FileMode.Open, FileAccess.Read)
                : ((ILayoutStreamProvider)parameter).LayoutStream)
            {
                m_dock.LoadLayout(stream);
            }

            if (SetContentCommand != null && SetContentCommand.CanExecute(m_dock))
            {
                SetContentCommand.Execute(m_dock);
            }

            var command = new SetDockPanelHeaderCommand();
            if (command.CanExecute(m_dock))
            {
                command.Execute(m_dock);
            }
        }
    }
}
