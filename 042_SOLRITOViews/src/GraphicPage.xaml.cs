/*
 * Lays out a page holding a newly created 2D graphic page and, once loaded, the 3D view supplied
 * by the application's singleton 3D graphic service.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Views
{
    /// <summary>
    /// GraphicPage.xaml 的交互逻辑
    /// </summary>
    public partial class GraphicPage : Page
    {
        public GraphicPage()
        {
            InitializeComponent();
            this.Graphic2D.Content = new Graphic2DPage();

            this.Graphic3DService = ApplicationServices.getSingletonService<IGraphic3DService>();
        }

        public IGraphic3DService Graphic3DService
        {
            get; set;
        }

        private void OnLoaded(object sender, System.Windows.RoutedEventArgs e)
        {
            // The 3D area stays empty when no service is available.
            if(null != Graphic3DService)
            {
                Graphic3D.Content = Graphic3DService.View3D;
            }
        }
    }
}
