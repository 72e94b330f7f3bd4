/*
 * Opens a modal position-change dialog whenever the attached view controller asks for one. When
 * the application service finishes loading, it looks up the view controller and the data-element
 * service. Assigning the view controller moves the event subscription from the old controller to
 * the new one, and Dispose detaches it by setting the controller to null. Each request builds a
 * view model from three things: the event arguments, the controller's model taken as a
 * StructurePosition, and the data-element service. It then shows the dialog centred on the main
 * window.
 */
using System.Windows;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Windows;
using SellaVia.Data;

namespace SOLRITO.Windows
{
    class ControlService : Contracts.IControlService
    {
        private IViewController m_viewController;
        
        public ControlService() { }

        public string Name
        {
            get { return GetType().FullName; }
        }

        public IViewController ViewController
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return m_viewController;
            }
            set
            {
                // Skipping an equal value keeps the handler from being attached twice to the same
                // controller.
                if (value != ViewController)
                {
                    if (ViewController != null)
                    {
                        ViewController.PositionChangeDialogRequested -= OnPositionChangeDialogRequested;
                    }

                    m_viewController = value;

                    if (ViewController != null)
                    {
                        ViewController.PositionChangeDialogRequested += OnPositionChangeDialogRequested;
                    }
                }
            }
        }
        
        public IDataElementService DataElementService
        {
            get;set;
        }

        public void Dispose()
        {
            ViewController = null;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            // Going through the property setter means any earlier controller loses the handler
            // before the new one gains it.
            ViewController = sender.GetService<IViewController>();
            DataElementService = sender.GetService<IDataElementService>();
        }

        private void OnPositionChangeDialogRequested(object sender, PositionChangeEventArgs e)
        {
            PositionChangeRequestDialog dialog = new PositionChangeRequestDialog();
            // The 'as' cast on Model yields null when the model is not a StructurePosition, so the
            // view model can receive a null position.
            dialog.DataContext = new SOLRITO.ViewModel.PositionChangeRequestDialogViewModel() { Arguments = e, 
                StructurePosition = (ViewController as SellaVia.Common.IController).Model as StructurePosition,
                DataElementService = this.DataElementService };
            dialog.Owner = Application.Current.MainWindow;
            dialog.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            dialog.ShowDialog();
        }
    }
}
