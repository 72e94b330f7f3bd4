using System.Windows;
using System.Windows.Forms.Integration;
using SOLRITO.Contracts;
using SOLRITO.Graphic2D;
using SOLRITO.Project;
using SOLRITO.Windows.Factories;

namespace SOLRITO.Views.Factories
{
    /// <summary>
    /// The views the pages of this part share. Each is made at its first use, once: a page that
    /// shows one takes it from the page before.
    /// </summary>
    public static class ViewsFactory
    {
        private static FrameworkElement m_graphic2D;
        private static FrameworkElement m_infoArea;

        /// <summary>The 2D drawing of the graphic service, a WinForms control, in its WPF host.</summary>
        public static FrameworkElement Graphic2D
        {
            get
            {
                if (m_graphic2D == null)
                    m_graphic2D = new WindowsFormsHost { Child = ApplicationServices.getSingletonService<IGraphicService>().Graphic2D.MainControl };
                return m_graphic2D;
            }
        }

        /// <summary>The controller of the length unit the 2D drawing is measured in.</summary>
        public static IGraphic2DMeasurementController Graphic2DController
        {
            get { return HDB2DMeasurementController.GetInstance(); }
        }

        /// <summary>The info area (results and validation) of the program's window.</summary>
        public static FrameworkElement InfoArea
        {
            get
            {
                if (m_infoArea == null)
                    m_infoArea = new InfoAreaViewFactory().MainControl;
                return m_infoArea;
            }
        }
    }
}
