/*
 * Creates one instance of each page used as pane content and holds it, so the same UserControl
 * objects are reused each time a pane's content is set. The constructor calls the virtual
 * InitializeComponent, which builds the pages. The properties have public getters and protected
 * setters, so only InitializeComponent or a subclass can replace a page. Each setter skips the
 * assignment when it is given the same reference. InputContentController and the layout commands
 * read these properties to fill panes.
 */
using System.Windows.Controls;

using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Views;
using SOLRITO.Windows.Pages.Component;
using SOLRITO.Windows.Pages.InfoArea;
using SOLRITO.Windows.Pages.Project;

namespace SOLRITO.Windows.Docking.Controllers
{
    public class LayoutController
    {
        private UserControl m_ProjectPage;
        private UserControl m_InputPage;
        private UserControl m_InputComponent;
        private UserControl m_View3DPage;
        private UserControl m_View2DPage;
        private UserControl m_ProjectExplorer;
        private UserControl m_InfoArea;
        private UserControl m_InfoAreaValidation;
        private UserControl m_InfoAreaResults;
        private UserControl m_PrintingPage;

        #region Construction

        /// <summary>
        /// This calls a virtual method from the constructor. An override runs before the subclass's
        /// own constructor body, so it must not depend on fields that body sets.
        /// </summary>
        public LayoutController()
        {
            InitializeComponent();
        }

        #endregion

        #region Properties

        public UserControl ProjectExplorer
        {
            get
            {
                return m_ProjectExplorer;
            }
            protected set
            {
                if (m_ProjectExplorer != value)
                {
                    m_ProjectExplorer = value;
                }
            }
        }

        public UserControl ProjectPage
        {
            get
            {
                return m_ProjectPage;
            }
            protected set
            {
                if (m_ProjectPage != value)
                {
                    m_ProjectPage = value;
                }
            }
        }

        public UserControl InputPage
        {
            get
            {
                return m_InputPage;
            }
            protected set
            {
                if (m_InputPage != value)
                {
                    m_InputPage = value;
                }
            }
        }

        public UserControl InputComponent
        {
            get
            {
                return m_InputComponent;
            }
            protected set
            {
                if (m_InputComponent != value)
                    m_InputComponent = value;
            }
        }

        public UserControl View3DPage
        {
            get
            {
                return m_View3DPage;
            }
            protected set
            {
                if (m_View3DPage != value)
                {
                    m_View3DPage = value;
                }
            }
        }

        public UserControl View2DPage
        {
            get
            {
                return m_View2DPage;
            }
            protected set
            {
                if (m_View2DPage != value)
                {
                    m_View2DPage = value;
                }
            }
        }

        /// <summary>
        /// InitializeComponent does not assign this property, so it stays null unless a subclass
        /// sets it.
        /// </summary>
        public UserControl InfoArea
        {
            get
            {
                return m_InfoArea;
            }
            protected set
            {
                if (m_InfoArea != value)
                {
                    m_InfoArea = value;
                }
            }
        }

        public UserControl InfoAreaValidation
        {
            get
            {
                return m_InfoAreaValidation;
            }
            protected set
            {
                if (m_InfoAreaValidation != value)
                {
                    m_InfoAreaValidation = value;
                }
            }
        }

        public UserControl InfoAreaResults
        {
            get
            {
                return m_InfoAreaResults;
            }
            protected set
            {
                if (m_InfoAreaResults != value)
                {
                    m_InfoAreaResults = value;
                }
            }
        }

        public UserControl PrintingPage
        {
            get
            {
                return m_PrintingPage;
            }
            protected set
            {
                if (m_PrintingPage != value)
                {
                    m_PrintingPage = value;
                }
            }
        }

        #endregion

        /// <summary>
        /// View3DPage wraps the View3D object of the IGraphic3DService singleton in a plain
        /// UserControl. That service must therefore be available before any LayoutController is
        /// built, and DockingService builds one in its constructor. Each page exists once per
        /// LayoutController, and WPF lets an element have only one parent at a time.
        /// </summary>
        protected virtual void InitializeComponent()
        {
            ProjectExplorer = new ProjectExplorerPage();

            InputPage = new InputPage();
            ProjectPage = new ProjectPage();
            InputComponent = new ComponentPage();

            View3DPage = new UserControl()
            {
                Content = ApplicationServices.getSingletonService<IGraphic3DService>().View3D,
            };
            View2DPage = new Graphic2DPage();

            InfoAreaValidation = new InfoAreaValidation();
            InfoAreaResults = new InfoAreaResults();

            PrintingPage = new ResultPreviewControl();
        }
    }
}
