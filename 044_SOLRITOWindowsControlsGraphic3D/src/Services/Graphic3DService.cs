/*
 * Application service that exposes the 3D view and produces snapshots of it.
 * OnApplicationServiceLoadFinished fills the controller and View3D, so it must run before Enable3D
 * or GetGraphicAsImage is used. Snapshots run on the view's dispatcher: the camera switches to a
 * dimetric view, zooms to fit and renders, then the saved camera is restored.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using ASFrame.Extensions;
using ASFrame.Extensions.Windows;
using devDept.Eyeshot;
using devDept.Graphics;
using SOLRITO.Contracts;
using SOLRITO.Windows.Controls.Graphic3D.Controller;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using SOLRITO.Windows.Controls.Graphic3D.Factories;
using SOLRITO.Windows.Controls.Graphic3D.ViewModel;
using Point = System.Windows.Point;
using Size = System.Drawing.Size;
using Image = System.Drawing.Image;

namespace SOLRITO.Windows.Controls.Graphic3D.Services
{
    internal class Graphic3DService : NotifyPropertyChanged, IGraphic3DService
    {
        private IServiceContainer m_serviceContainer;
        private UserControl m_view3D;
        private Graphic3DController m_Graphic3DController;

        public Graphic3DService()
        {
        }

        public string Name => GetType().FullName;

        /// <summary>
        /// PropertyChanged is raised only when a different view is assigned.
        /// </summary>
        public UserControl View3D
        {
            get { return m_view3D; }
            set
            {
                if (m_view3D != value)
                {
                    m_view3D = value;
                    firePropertyChanged(m_view3DArgs);
                }
            }
        }

        /// <summary>
        /// The event args are created once and reused for every View3D notification.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_view3DArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DService>(o => o.View3D);
        /// <summary>
        /// This forwards to the controller, which is null until load finishes, so earlier access
        /// throws.
        /// </summary>
        public bool Enable3D
        {
            get { return m_Graphic3DController.Enable; }
            set { m_Graphic3DController.Enable = value; }
        }


        public void Dispose()
        {
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            m_serviceContainer = EnvironmentFactory.GetEnvironment(sender);
            m_Graphic3DController = m_serviceContainer.GetService<Graphic3DController>();

            View3D = m_serviceContainer.GetService<View3D>();

            // Only in the Production runtime is the layout bound to the main window handle and
            // created, with reflections, silhouettes and shadows turned off.
            if (sender.CurrentRuntime == ApplicationRuntime.Production)
            {
                var view = m_serviceContainer.GetService<ILayoutProvider>().Layout;

                var handle = new WindowInteropHelper(Application.Current.MainWindow).Handle;
                view.windowHandle = handle;
                view.CreateControl();
                view.Rendered.PlanarReflections = false;
                view.Rendered.SilhouettesDrawingMode = silhouettesDrawingType.Never;
                view.Rendered.ShadowMode = shadowType.None;
                view.Invalidate();
             }
        }

        public Image GetGraphicAsImage(Size size)
        {
            return GetGraphicAsImage_WithRenderBitmap(size);
        }

        /// <summary>
        /// Renders into a fixed PNG path and reads it back. Image.FromFile keeps that file locked
        /// while the returned image is alive.
        /// </summary>
        private Image GetGraphicAsImage_WithSaveFile()
        {
            var provider = (ILayoutProvider)View3D;

            string file = string.Empty;
            // Invoke runs on the UI thread and blocks until done; the path is passed out through
            // the captured local.
            View3D.Dispatcher.Invoke(() =>
            {
                return file = SaveToFile(provider.Layout, ImageFormat.Png, viewType.Dimetric);
            });
            return Image.FromFile(file);
        }

        /// <summary>
        /// The cast throws if View3D does not implement ILayoutProvider.
        /// </summary>
        private Bitmap GetGraphicAsImage_WithRenderBitmap(Size size)
        {
            var provider = (ILayoutProvider)View3D;

            Bitmap bmp = null;
            View3D.Dispatcher.Invoke(() =>
            {
                return bmp = RenderToBitmap(provider.Layout, size, viewType.Dimetric);
            });
            return bmp;
        }

        /// <summary>
        /// The camera is saved first and restored in finally, so the user's view returns even if
        /// writing fails. On failure the exception is only logged and the returned path may be
        /// empty or name a file that was not written.
        /// </summary>
        private string SaveToFile(ViewportLayout viewportLayout, ImageFormat imageFormat, viewType viewType = viewType.Dimetric)
        {
            string fileName = @"";

            viewportLayout.SaveView(out Camera camera);
            var size = viewportLayout.Viewports[0].Size;

            try
            {
                viewportLayout.SetView(viewType);
                viewportLayout.ZoomFit();
                viewportLayout.Invalidate();

                string tempFileDir = @"C:\Temp";
                if (!Directory.Exists(tempFileDir))
                {
                    Directory.CreateDirectory(tempFileDir);
                }

                fileName = Path.Combine(tempFileDir, "default.png");
                viewportLayout.Viewports[0].WriteToFileRaster(1f, fileName, imageFormat, false, true);
            }
            catch (Exception e)
            {
                Debug.WriteLine(e.ToString());
            }
            finally
            {
                viewportLayout.RestoreView(camera);
                viewportLayout.Invalidate();
            }

            return fileName;
        }

        /// <summary>
        /// Waits until the layout is idle so the snapshot does not overlap a running draw. It then
        /// hides the coordinate icon and resizes to the requested size so ZoomFit frames for that
        /// aspect ratio. Camera, icon and size are restored afterwards, but only if no step throws.
        /// </summary>
        private Bitmap RenderToBitmap(ViewportLayout viewportLayout, Size size, viewType viewType = viewType.Dimetric)
        {
            viewportLayout.Dispatcher.BlockWhile(() => viewportLayout.IsBusy);
            viewportLayout.SaveView(out Camera camera);
            var origin = viewportLayout.Size;

            viewportLayout.SetView(viewType);
            viewportLayout.GetCoordinateSystemIcon().Visible = false;
            viewportLayout.Size = size;
            viewportLayout.ZoomFit();
            viewportLayout.Invalidate();

            var bmp = viewportLayout.RenderToBitmap(size, false, true);
            viewportLayout.RestoreView(camera);
            viewportLayout.GetCoordinateSystemIcon().Visible = true;
            viewportLayout.Size = origin;
            viewportLayout.Invalidate();
            return bmp;
        }
    }
}
