/*
 * Hosts the right-side area control and swaps the input frame's page when the workplace changes.
 * The constructor resolves the view-controller service as IWorkPlace and subscribes to
 * WorkPlaceChanged only if that cast succeeds. It then fills RightAreaFrame from a new
 * RightSideAreaViewFactory. On each change, "Position" and "Component" navigate InputFrame,
 * "Project" runs the show-project command, and any other value does nothing.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.ComponentModel;
using SOLRITO.Project;
using SOLRITO.Contracts;
using SellaVia.Common;
using System.Linq;
using Pririra.Contracts;

namespace SOLRITO.Windows
{
    /// <summary>
    /// SubClientPage.xaml 的互動邏輯
    /// </summary>
    public partial class SubClientPage : System.Windows.Controls.Page
    {
        IWorkPlace workPlaceManager;
  
        public SubClientPage()
        {
          
            InitializeComponent();

            this.workPlaceManager = ApplicationServices.GetInstance().GetService(typeof(SOLRITO.Contracts.IViewController)) as IWorkPlace;

            if (this.workPlaceManager != null)
            {
                this.workPlaceManager.WorkPlaceChanged += new IWorkPlace.WorkPlaceChangedEventHandler(workPlaceManager_WorkPlaceChanged);
            }

            this.RightAreaFrame.Content = new Factories.RightSideAreaViewFactory().MainControl;
        }

        void workPlaceManager_WorkPlaceChanged(object sender, EventArgs e)
        {
            switch (this.workPlaceManager.WorkPlace)
            {
                case "Position":
                    // The substring test on the current Source skips navigation when the target
                    // page is already shown, so repeated events do not reload it.
                    if (!InputFrame.Source.ToString().Contains("InputPage.xaml"))
                    {
                        InputFrame.Source = new Uri("/HDB.Windows;component/Pages/Input/InputPage.xaml", UriKind.Relative);
                    }
                
                    break;
                case "Project":
                    // Runs the routed command with no parameter and no target element.
                    Commands.CommandProvider.cmdShowProject.Execute(null, null);
                    break;
                case "Component":
                    if (!InputFrame.Source.ToString().Contains("ComponentPage.xaml"))
                    {
                        InputFrame.Source = new Uri("/HDB.Windows;component/Pages/Component/ComponentPage.xaml", UriKind.Relative);
                        
                    }
                    break;
                default:
                    break;

            }
        }

       
    }
}
