/*
 * Window contract: settable application service and plan model, plus a Close method.
 */
using System.Windows;
using System.Windows.Controls;
using SOLRITO.Contracts;
using SOLRITO.AllPlan.Contracts;

namespace SOLRITO.AllPlan.UI
{
    interface IAllPlanWindow
    {
        IApplicationService ServiceContainer { get; set; }
        IAllPlanModel Model { get; set; }
        void Close();
    }
}
