/*
 * Manages the RadDocking layout: loading it when a dock is assigned, saving it to a config file,
 * resetting it to fallbacks and reloading it. Assigning Dock runs Init, which tries the commands
 * from getLoadCommands in order (saved file, built-in resource, newly created layout) and then
 * starts the controllers through InitControllers. Layout changes are carried out by
 * ParameterCommand wrappers whose parameter is a file or resource provider or the dock itself.
 * After most of them the validation image controller is stopped and started again. The file
 * location depends on the program mode and runtime environment and is resolved lazily.
 */
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls;
using SOLRITO.Project;
using ASFrame.Extensions;
using SellaVia;

using SOLRITO.Windows.Docking.Commands.Layout;
using SOLRITO.Windows.Docking.Commands.Show;
using SOLRITO.Windows.Docking.Commands;
using SOLRITO.Windows.Docking.Config;
using SOLRITO.Windows.Docking.Controllers;
using SOLRITO.Windows.Pages.InfoArea;

namespace SOLRITO.Windows.Docking
{
    public partial class DockingService : IDockingService
    {
        /// <summary>
        /// Built on the first use of Value, so the mode and environment checks in
        /// createDefaultLayoutProvider run then, not in the constructor.
        /// </summary>
        private readonly Lazy<IConfigFilePathProvider> m_layoutFileProvider;
        private RadDocking m_dock;
        private readonly LayoutController m_layoutController;
        /// <summary>
        /// Filled by InitControllers. Lookups use OfType().FirstOrDefault, so only the first
        /// controller of each type is restarted or queried.
        /// </summary>
        private readonly List<IController> m_controllers;

        public DockingService()
        {
            m_controllers = new List<IController>();
            m_layoutController = new LayoutController();
            m_layoutFileProvider = new Lazy<IConfigFilePathProvider>(createDefaultLayoutProvider);
        }

        public string Name
        {
            get
            {
                return GetType().FullName;
            }
        }

        public RadDocking Dock
        {
            get
            {
                return m_dock;
            }
            set
            {
                // Only a different reference triggers a reload; assigning the same RadDocking
                // again does nothing. Clean runs on the old dock before the field changes, then
                // Init loads a layout into the new dock.
                if (m_dock != value)
                {
                    Clean();
                    m_dock = value;
                    Init();
                }
            }
        }
        
        [Obsolete("Sollte nicht direkt verwendet werden und dient nur der Interoperabilität zwischen WinForms und Telerik")]
        public LayoutController LayoutController
        {
            get
            {
                return m_layoutController;
            }
        }

        public IEnumerable<Controls.IMenuItem> ViewMenuItems
        {
            get
            {
                // Returns an empty array instead of null when no ViewMenuItemController is
                // registered, for example before Init has run.
                var c = m_controllers.OfType<ViewMenuItemController>().FirstOrDefault();
                return c == null
                    ? new Controls.IMenuItem[] { }
                    : c.Items;
            }
        }

        /// <summary>
        /// Runs the mode-specific command from getResetCommands only if CanExecute allows it. The
        /// validation image controller is restarted in either case.
        /// </summary>
        public void ResetLayout()
        {
            // restore fallbacks by business logic for each runtime environment
            ParameterCommand cmd = getResetCommands();
            if (cmd != null
                && cmd.CanExecute())
            {
                cmd.Execute();
            }

            ResetValidationImageController();

            return;
        }

        public void OldLayout()
        {
            // restore fallbacks by business logic for each runtime environment
            ParameterCommand cmd = getLoadOldLayoutCommand();
            if (cmd != null
                && cmd.CanExecute())
            {
                cmd.Execute();
            }

            ResetValidationImageController();
        }

        /// <summary>
        /// Writes to the lazily resolved config path. FileMode.Create truncates an existing file,
        /// so the saved layout fully replaces the previous one. Does nothing while no dock is set.
        /// </summary>
        public void SaveState()
        {
            if (m_dock != null)
            {
                // The HDB folder in the application data may not exist yet at the first start.
                Directory.CreateDirectory(Path.GetDirectoryName(m_layoutFileProvider.Value.ConfigFilePath));
                using (FileStream stream = File.Open(m_layoutFileProvider.Value.ConfigFilePath, FileMode.Create, FileAccess.Write))
                {
                    m_dock.SaveLayout(stream);
                    stream.Flush();
                    stream.Close();
                }
            }
        }

        public void SaveUserLayout()
        {
            var cmd = new SaveUserLayoutCommand();
            if (cmd != null)
            {
                cmd.Execute(m_dock);
            }
        }

        /// <summary>
        /// Unlike SaveUserLayout, loading is gated by CanExecute. The validation image controller
        /// is restarted even when nothing was loaded.
        /// </summary>
        public void LoadUserLayout()
        {
            var cmd = new LoadUserLayoutCommand(m_layoutController);
            if (cmd.CanExecute(m_dock))
            {
                cmd.Execute(m_dock);
            }

            ResetValidationImageController();
        }

        /// <summary>
        /// Loads straight from the saved config file without the fallback chain that Init uses.
        /// Afterwards both the validation image controller and the view menu controller are
        /// restarted.
        /// </summary>
        public void ReloadLayout()
        {
            if (m_layoutFileProvider.Value != null)
            {
                var cmd = new ParameterCommand( new LoadLayoutCommand(m_dock) {  SetContentCommand = new SetContentForHostWindowsCommand(m_layoutController) } );
                cmd.Parameter = m_layoutFileProvider.Value;

                if (cmd != null)
                {
                    cmd.Execute();
                }

                ResetValidationImageController();
                ResetViewMenuItemController();
            }
        }


        protected void Init()
        {
            IEnumerable<ParameterCommand> commands = getLoadCommands();
            // Executes the first command in list order whose CanExecute is true. If none can
            // execute, nothing is loaded and no controllers are started.
            ParameterCommand cmd = commands.FirstOrDefault(cmd_ => cmd_.CanExecute());
            if (cmd != null)
            {
                // If Execute or InitControllers throws, the catch decides what to try next. The
                // saved-file case is recognised by reference equality between the parameter and
                // m_layoutFileProvider.Value. This works because getLoadCommands puts that same
                // instance into the first command.
                try
                {
                    cmd.Execute();
                    InitControllers();
                }
                catch
                {
                    // The resource retry happens only when the saved file failed in CSM mode. Any
                    // other failure falls back to the next executable command in list order.
                    if (cmd.Parameter == m_layoutFileProvider.Value && HdbData.StartProgramMode == EnumDictionary.ProgramMode.CSM)
                    {   // FallbackDock gets loaded if the normal docking layout could not be loaded
                        // The command is chosen by provider type, not by position. SaveState then
                        // runs even if no command was found, overwriting the saved file with
                        // whatever layout the dock now holds, so the next start does not read the
                        // file that failed.
                        cmd = commands.Where(cmd_ => cmd_.CanExecute() && (cmd_.Parameter is DefaultLayoutResourceStreamProvider))
                                     .FirstOrDefault();

                        if (cmd != null)
                        {
                            cmd.Execute();
                            InitControllers();
                        }

                        SaveState();
                    }
                    else
                    {
                        ParameterCommand failed = cmd;
                        // For example, outside CSM mode, if the saved-file command throws, the
                        // search looks only past that command, so the built-in resource is tried
                        // next, then CreateNewLayoutCommand. InitControllers runs even if no later
                        // command could execute.
                        cmd = commands.SkipWhile(cmd_ => cmd_ != failed).Skip(1)
                                     .FirstOrDefault(cmd_ => cmd_.CanExecute());

                        if (cmd != null)
                        {
                            cmd.Execute();
                        }

                        InitControllers();
                    }
                }

                {// save default docking layout if not already exists or other `StartSetting`s differ
                    // Runs after every load path. While StartWithLayout is off, each start
                    // overwrites the saved file with the layout just loaded.
                    if (!File.Exists(m_layoutFileProvider.Value.ConfigFilePath)
                        || !ProgramProperties.StartWithLayout)
                    {
                        SaveState();
                    }
                }
            }
        }

        protected void Clean()
        {
            if (m_dock != null)
            {
                m_dock.Panes.ToList().Clear();
            }
        }

        /// <summary>
        /// In MB mode a reset reloads the MB layout resource through LoadLayoutCommand, with
        /// content set for the host windows. In every other mode it delegates to
        /// LoadFallbackLayoutCommand, with the dock as parameter.
        /// </summary>
        private ParameterCommand getResetCommands()
        {
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.MB)
            {
                var setCommand = new SetContentForHostWindowsCommand(m_layoutController);

                ILayoutStreamProvider provider = createFallbackLayoutProvider();

                ParameterCommand r_cmd = new ParameterCommand(new LoadLayoutCommand(m_dock) { SetContentCommand = setCommand });
                r_cmd.Parameter = provider;
                return r_cmd;
            }
            else
            {
                return      new ParameterCommand(new LoadFallbackLayoutCommand(m_layoutController)) { Parameter = m_dock };
            }
        }

        private ParameterCommand getLoadOldLayoutCommand()
        {
                return      new ParameterCommand(new LoadOldLayoutCommand(m_layoutController)) { Parameter = m_dock };
        }

        /// <summary>
        /// In CSM mode the layout lives in LocalAppDataConfigFileProvider's file when the
        /// environment is "Local" or StartWithoutRemoteProtocol is set, and in the other CSM
        /// provider's file otherwise. Any other mode uses MbLayoutFileProvider.
        /// </summary>
        private IConfigFilePathProvider createDefaultLayoutProvider()
        {
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.CSM) {
                if (Environments.GetTypeOfRuntimeEnvironment().Equals("Local")
                    || ProgramProperties.StartWithoutRemoteProtocol) { 
                    return new LocalAppDataConfigFileProvider();
                } else {
                    return new CitrixLayoutFileProvider();
                    }
                } else {
                    return new MbLayoutFileProvider();
            }
        }

        /// <summary>
        /// In CSM mode this returns DefaultLayoutResourceStreamProvider, which is the type that the
        /// catch in Init searches for.
        /// </summary>
        private ILayoutStreamProvider createFallbackLayoutProvider()
        {
            if (HdbData.StartProgramMode == EnumDictionary.ProgramMode.CSM) {
                return new DefaultLayoutResourceStreamProvider();
            } else {
                return new MbLayoutResourceStreamProvider();
            }
        }

        /// <summary>
        /// The order of this list is the fallback chain that Init walks, and both load commands
        /// share one SetContentForHostWindowsCommand. Each call builds new command instances, so
        /// Init reads the list once and keeps it; that keeps the identities stable for the
        /// SkipWhile search.
        /// </summary>
        private IEnumerable<ParameterCommand> getLoadCommands()
        {
            var setCommand = new SetContentForHostWindowsCommand(m_layoutController);
            ILayoutStreamProvider fallbackprovider = createFallbackLayoutProvider();

            var lst = new List<ParameterCommand>()
                {
                    new ParameterCommand(new LoadLayoutCommand(m_dock)
                    {
                        SetContentCommand = setCommand
                    }) { Parameter = m_layoutFileProvider.Value },

                    new ParameterCommand(new LoadLayoutCommand(m_dock)
                    {
                        SetContentCommand = setCommand
                    }) { Parameter = fallbackprovider },

                    new ParameterCommand(new CreateNewLayoutCommand(m_layoutController)) { Parameter = m_dock }
                };

            return lst;
        }

        /// <summary>
        /// Restarts the controller with Stop and then Start. FirstOrDefault yields null if no
        /// ValidationImageController was registered, so this expects InitControllers to have added
        /// one.
        /// </summary>
        private void ResetValidationImageController()
        {
            ValidationImageController validValidationImageController = m_controllers.OfType<ValidationImageController>().FirstOrDefault();
            validValidationImageController.Stop();
            validValidationImageController.Start();
        }

        private void ResetViewMenuItemController()
        {
            ViewMenuItemController viewMenuItemController = m_controllers.OfType<ViewMenuItemController>().FirstOrDefault();
            viewMenuItemController.Stop();
            viewMenuItemController.Start();
        }

        #region IService Members

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
        }

        #endregion

        /// <summary>
        /// Panes are found by serialization tag. An unknown name throws ArgumentException instead
        /// of returning false, so callers can tell a hidden pane from a missing one.
        /// </summary>
        public bool IsPaneVisible(string paneName)
        {
            RadPane pane = m_dock.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals(paneName)).FirstOrDefault();
            if (pane != null)
            {
                return !pane.IsHidden;
            }

            throw new ArgumentException(string.Format(@"Pane with name ""{0}"" not found!", paneName));
        }

        /// <summary>
        /// Refreshes language through the controllers' restart: DockHeaderController re-applies
        /// headers in Start, and the validation image controller is restarted as well. Unlike the
        /// validation image restart, a missing DockHeaderController is tolerated here.
        /// </summary>
        public void UpdateLanguage()
        {
            // docking controller
            var dhc = m_controllers.OfType<DockHeaderController>().FirstOrDefault();
            {
                if (dhc != null)
                {
                    dhc.Stop();
                    dhc.Start();
                }
            }

            // infoarea
            ResetValidationImageController();
        }
    }
}
