/*
 * Connects the service framework to an AllPlanCore that loads and saves a file.
 * OnApplicationServiceLoadFinished is expected to run first: it stores the application service,
 * builds the save and 3D view commands, and creates the core. Load and the save command reuse that
 * core and share the remembered file name, which a view clear resets. Requests from the core, and
 * the close and 3D view requests raised here, all leave through the one Requesting event.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.ComponentModel;

using ASFrame.Extensions;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.AllPlan.Commands;

namespace SOLRITO.AllPlan.Services
{
    class AllPlanService : IAllPlanService
    {
        #region private
        private AllPlanCore allPlanCore;



		

        private IApplicationService applicationService;
        private ICommand view3DCommand;
        private ICommand saveCommand;
        private string fileName;
        #endregion

        #region IAllPlanService Members

        public ICommand Save { get { return saveCommand; } }

        public ICommand View3D { get { return view3DCommand; } }

        public string Load(string filename)
        {
            // The core is created only here if still null, so the handler is attached once. A core
            // made before OnApplicationServiceLoadFinished gets a null application service and is
            // kept afterwards.
            if (allPlanCore == null)
            {
                allPlanCore = new AllPlanCore(applicationService);
                allPlanCore.Requesting += new IRequesting.RequestingEventHandler(allPlanCore_Requesting);
            }
            if (allPlanCore.Load(filename))
            {
                fileName = filename;

                // A file name found on the process command line switches the data root to allplan
                // mode. In that mode, save later closes the application.
                if (Environment.CommandLine.Contains(filename))
                {
                    (applicationService.GetService<IDataElementService>().Root as HdbData).ProgramMode = EnumDictionary.ProgramMode.allplan;
                }



                return allPlanCore.OutXml;
            }


            // An empty string signals a failed load; fileName keeps its previous value.
            return string.Empty;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            this.applicationService = sender;

            view3DCommand = new View3DCommand(show3DView);
            saveCommand = new SaveCommand(sender, save);

            



            

            if (allPlanCore == null)
            {
                allPlanCore = new AllPlanCore(applicationService);
                allPlanCore.Requesting += new IRequesting.RequestingEventHandler(allPlanCore_Requesting);
            }

            var viewController = applicationService.GetService<IViewController>();
            if (viewController != null)
            {
                viewController.PropertyChanged += new PropertyChangedEventHandler(viewController_PropertyChanged);
            }
        }

        #endregion

		#region IService Members
		public string Name { get { return GetType().Name; } }
		#endregion
	
		#region IDisposable Members
		/// <summary>
		/// Disposing only asks listeners to close the view.
		/// </summary>
		public void Dispose()
		{
			ActionRequest request = new ActionRequest(eRequesting.closeView.ToString());
			fireRequesting(this, request);
		}
		#endregion
	
	
		#region IRequesting Members
        public event IRequesting.RequestingEventHandler Requesting;
		#endregion

        #region private
        private void viewController_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // After a clear, the next save passes a null file name to the core.
            if (e.PropertyName == "ViewController.Clear")
            {
                fileName = null;
            }
        }

        private void allPlanCore_Requesting(object sender, RequestEventArgs e)
        {
            fireRequesting(sender, e);
        }
        private void fireRequesting(object sender, RequestEventArgs e)
        {
            if (Requesting != null)
            {
                Requesting(sender, e);
            }
        }

        /// <summary>
        /// Wraps a bare request in event args so both overloads raise the same event. Nothing is
        /// raised when no handler is attached.
        /// </summary>
        private void fireRequesting(object sender, IRequest request)
        {
            if (Requesting != null)
            {
                Requesting(sender, new RequestEventArgs(request));
            }
        }

        private void show3DView()
        {
            ActionRequest request = new ActionRequest(eRequesting.open3DView.ToString());
            fireRequesting(this, request);
        }

        private void save()
        {
            if (allPlanCore == null)
            {
                allPlanCore = new AllPlanCore(applicationService);
                allPlanCore.Requesting += new IRequesting.RequestingEventHandler(allPlanCore_Requesting);
            }

            // In allplan mode the application closes right after saving, through the WPF Close
            // routed command.
            allPlanCore.Save(fileName);
            if ((applicationService.GetService<IDataElementService>().Root as HdbData).ProgramMode == EnumDictionary.ProgramMode.allplan)
            {
                ApplicationCommands.Close.Execute(null, null);
            }
        }
        #endregion
    }
}
