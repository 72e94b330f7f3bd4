/*
 * Takes the application service and the model as name/value parameters keyed "IApplicationService"
 * and "IModel", in any order, and passes each on to the window if one is open. Setting the service
 * moves the Requesting handler from the previous Allplan service to the new one, so only one
 * service's requests reach OnRequesting. The window is made on the first open3DView request, gets
 * the service and model held at that moment, and is forgotten when it closes.
 */
using System.Collections.Generic;
using SOLRITO.AllPlan.Contracts;
using SOLRITO.AllPlan.UI.Pages;
using SOLRITO.Contracts;

namespace SOLRITO.AllPlan.UI
{
    /// <summary>
    /// The user interface of the Allplan exchange that the program's settings name
    /// (AllplanUiProvider.Assembly, AllplanUiProvider.Class). It keeps the application service and
    /// the loaded model it is given, and opens the view of the model when the Allplan service asks
    /// for it (its View3D command) and closes it when the service goes.
    /// </summary>
    public class AllplanUiProvider : IAllplanUiProvider
    {
        private IApplicationService applicationService;
        private IAllPlanModel model;
        private IAllPlanService allPlanService;
        private IAllPlanWindow window;

        /// <summary>
        /// The name is not used; the parameters are applied in list order, so a later entry with
        /// the same key overrides an earlier one.
        /// </summary>
        public void Initialize(string name, List<KeyValuePair<string, object>> parameters)
        {
            foreach (KeyValuePair<string, object> parameter in parameters)
            {
                Initialize(parameter);
            }
        }

        public void Initialize(KeyValuePair<string, object> parameter)
        {
            // Other keys are ignored, and a value of the wrong type becomes null through the as
            // cast.
            switch (parameter.Key)
            {
                case "IApplicationService":
                    applicationService = parameter.Value as IApplicationService;
                    IAllPlanService service = applicationService?.GetService(typeof(IAllPlanService)) as IAllPlanService;
                    // Comparing first keeps the handler from being added twice when the same
                    // service is passed again.
                    if (service != allPlanService)
                    {
                        if (allPlanService != null)
                        {
                            allPlanService.Requesting -= OnRequesting;
                        }
                        allPlanService = service;
                        if (allPlanService != null)
                        {
                            allPlanService.Requesting += OnRequesting;
                        }
                    }
                    if (window != null)
                    {
                        window.ServiceContainer = applicationService;
                    }
                    break;
                case "IModel":
                    model = parameter.Value as IAllPlanModel;
                    if (window != null)
                    {
                        window.Model = model;
                    }
                    break;
            }
        }

        private void OnRequesting(object sender, RequestEventArgs e)
        {
            if (e.Request.ID == eRequesting.open3DView.ToString())
            {
                if (window == null)
                {
                    View3DWindow view = new View3DWindow { Title = Ressource.Graphic2D.View3DWindow };
                    // Clearing the field on close makes the next open3DView build a new window
                    // rather than show a closed one.
                    view.Closed += (s, args) => window = null;
                    window = view;
                    window.ServiceContainer = applicationService;
                    window.Model = model;
                }
                ((View3DWindow)window).Show();
                ((View3DWindow)window).Activate();
            }
            else if (e.Request.ID == eRequesting.closeView.ToString() && window != null)
            {
                window.Close();
            }
        }
    }
}
