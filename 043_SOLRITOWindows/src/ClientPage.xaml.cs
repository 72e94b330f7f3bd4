/*
 * Hosts the main client page and its two AvalonDock panes, ProjectExplorer and Project. The
 * constructor creates a ClientViewModel and uses its IsMBControled flag to decide which panes
 * start visible. Once the page has loaded it listens for CanExecuteChanged on the culture change
 * command, and each such notification calls DoUpdate. DoUpdate clears the DataContext and restores
 * it so that every binding re-reads the view model. The command handlers only ever dock the panes
 * on the left.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using AvalonDock;
using System.Windows.Input;

namespace SOLRITO.Windows
{
    /// <summary>
    /// ClientPage.xaml 的交互逻辑
    /// </summary>
    public partial class ClientPage : Page
    {
        #region 变量

        /// <summary>
        /// Holds the delegate that Page_Loaded attaches to the culture command.
        /// </summary>
        private EventHandler m_languageChangedEventListener;

        #endregion

        #region 构造函数

        public ClientPage()
        {
            InitializeComponent();
            this.DataContext = new SOLRITO.ViewModel.ClientViewModel();
            // When the flag is set, both panes are hidden. Otherwise only ProjectExplorer is shown
            // explicitly and Project keeps whatever state the layout gives it.
            if (((SOLRITO.ViewModel.ClientViewModel)this.DataContext).IsMBControled)
            {
                this._dockingManager.Hide(this.ProjectExplorer);
                this._dockingManager.Hide(this.Project);
            }
            else
            {
                this._dockingManager.Show(this.ProjectExplorer);
            }
        }

        #endregion

        #region 基本方法

        #region Page_Loaded

        /// <summary>
        /// 载入时处理
        /// </summary>
        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            this.m_languageChangedEventListener = new EventHandler(OnLanguageChanged);
            // CanExecuteChanged on the culture command is used as the language change signal.
            Commands.CommandProvider.cmdCultureChange.CanExecuteChanged += this.m_languageChangedEventListener;
            // Refreshes the bindings once at load, in addition to the refresh done on every later
            // culture change.
            DoUpdate();
        }

        #endregion

        #region viewCommand_ExecuteTargets

        /// <summary>
        /// viewCommand_ExecuteTargets
        /// </summary>
        private void viewCommand_ExecuteTargets(string parameter)
        {
            // Only the two pane names are recognised; any other parameter falls through and does
            // nothing.
            switch (parameter)
            {
                case "ProjectExplorer":
                    {
                        this._dockingManager.Show(ProjectExplorer, DockableContentState.Docked, AnchorStyle.Left);
                        break;
                    }
                case "Project":
                    {
                        this._dockingManager.Show(Project, DockableContentState.Docked, AnchorStyle.Left);
                        break;
                    }
            }
            return;
        }

        #region cmdShowProjectExplorer_Executed

        /// <summary>
        /// cmdShowProjectExplorer_Executed
        /// </summary>
        private void cmdShowProjectExplorer_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            this._dockingManager.Show(ProjectExplorer, DockableContentState.Docked, AnchorStyle.Left);
            return;
        }

        #endregion

        #region cmdShowProject_Executed

        /// <summary>
        /// cmdShowProject_Executed
        /// </summary>
        private void cmdShowProject_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Project is hidden and then shown docked on the left, whereas
            // cmdShowProjectExplorer_Executed calls Show alone.
            this._dockingManager.Hide(Project);
            this._dockingManager.Show(Project, DockableContentState.Docked, AnchorStyle.Left);
            return;
        }

        #endregion

        #region viewCommand_CanExecuteTargets

        /// <summary>
        /// viewCommand_CanExecuteTargets
        /// </summary>
        /// <param name="parameter"></param>
        /// <returns></returns>
        private bool viewCommand_CanExecuteTargets(object parameter)
        {
            // Every parameter is reported as executable.
            return true;
        }

        #endregion

        #endregion

        #region OnLanguageChanged

        /// <summary>
        /// OnLanguageChanged
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnLanguageChanged(object sender, EventArgs e)
        {
            DoUpdate();
        }

        #endregion

        #region DoUpdate

        /// <summary>
        /// 更新
        /// </summary>
        protected void DoUpdate()
        {
            // Setting the same object back would not count as a change, so the context is set to
            // null first; the two assignments raise DataContextChanged and make all bindings
            // re-evaluate against the same view model.
            Object objDataContext = this.DataContext;
            this.DataContext = null;
            this.DataContext = objDataContext;
        }
        #endregion

        #region Page_Unloaded

        /// <summary>
        /// Page_Unloaded
        /// </summary>
        private void Page_Unloaded(object sender, RoutedEventArgs e)
        {
        }

        #endregion

        #endregion
    }
}
