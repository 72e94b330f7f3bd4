/*
 * Shows calculation requests as dialogs, picking how to show them from the design code of the
 * current position. The constructor attaches this view to the view controller and subscribes to
 * the calculation service's Requesting event. Model notifications then store the position and
 * rebuild the strategy, and each later request goes to whichever strategy is current. An "IModel"
 * notification has to arrive before a "Common.DesignCode" one, because only it sets the position
 * the switch reads.
 */
using System.Windows;

using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows;
using SellaVia.WPF.Controlls;
using SellaVia.Common;

namespace SOLRITO.Windows
{
    public class DialogManager : IView
    {
        /// <summary>
        /// Holds the strategy for the current position and design code, or null when none applies,
        /// in which case incoming requests are dropped.
        /// </summary>
        private DialogShowStrategyBase dialogShowStrategy;

        private IViewController viewController;

        /// <summary>
        /// Strategies are built around this position, so a new strategy is created whenever it or
        /// its design code changes.
        /// </summary>
        private HDBPosition position;

        /// <summary>
        /// Both services come from the shared ApplicationServices registry. If either one is
        /// missing, its hookup is skipped without an error, and without the calculation service no
        /// request ever reaches this class.
        /// </summary>
        public DialogManager()
        {
            viewController = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
            if (viewController != null)
            {
                viewController.Attach(this);
            }

            ICalculationService requestService = ApplicationServices.GetInstance().GetService(typeof(ICalculationService)) as ICalculationService;
            if (requestService != null)
            {
                requestService.Requesting += RequestService_Requesting;
            }
        }

        private void RequestService_Requesting(object sender, RequestEventArgs e)
        {
            // A strategy exists only after an "IModel" notification carrying a recognised design
            // code; until then the request is not shown.
            if (dialogShowStrategy != null)
            {
                dialogShowStrategy.ShowDialog(e.Request);
            }
        }

        private void SetDialogShowStrategy()
        {
            // Codes are compared as exact, case-sensitive strings. A code not listed here clears
            // the strategy, so no strategy bound to an earlier position stays in place.
            switch (this.position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
                case "DIN 1045-1":
                    // Both DIN 1045-1 codes share one specialised strategy. The same grouping is
                    // used further down for the EC2, ETA and SIA 262 families.
                    dialogShowStrategy = new DialogShowStrategy_HDBDIN1045_1(this.position);
                    break;
                case "SWE":
                    // Several national codes have no specialised strategy and use the base class
                    // directly.
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "BEL":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "PL":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "CZ":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "HUN":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "BS":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "EC2FRA":
                case "EC2SWE":
                case "EC2ITA":
                case "EC2D":
				case "EC2A":
                    dialogShowStrategy = new DialogShowStrategy_EC2(this.position);
                    break;
                case "ETA":
                case "ETASWE":
                case "ETANOR":
                case "ETAD":
                case "ETAA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    dialogShowStrategy = new DialogShowStrategy_ETA(this.position);
                    break;
                case "ÖNorm97":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "SIA 162":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                case "SIA 262 03":
                case "SIA 262":
                    dialogShowStrategy = new DialogShowStrategy_SIA262(this.position);
					break;
				case "SIA 262:2013 03":
				case "SIA 262:2013":
						// The 2013 edition of SIA 262 gets its own strategy, separate from the
						// earlier SIA 262 codes above.
						dialogShowStrategy = new DialogShowStrategy_SIA2622013(this.position);
						break;
				case "ESP":
                    dialogShowStrategy = new DialogShowStrategyBase(this.position);
                    break;
                default:
                    dialogShowStrategy = null;
                    break;
            }
        }

        public void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    // The "as" cast gives a null position when the controller's model is not an
                    // HDBPosition.
                    this.position = viewController.Model as HDBPosition;
                    this.SetDialogShowStrategy();
                    break;
                // A design-code change on the same position only rebuilds the strategy. It reuses
                // the position stored by the last "IModel" notification.
                case "Common.DesignCode":
                    this.SetDialogShowStrategy();
                    break;
            }
        }
    }
}
