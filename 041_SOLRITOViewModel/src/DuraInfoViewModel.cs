/*
 * View model for an information window that shows a background image, a resource text, a check box
 * and a close button. The check box starts from the "ShowDuraInfo" user setting, and closing
 * writes its state back to that setting before closing the window passed as the command parameter.
 * DialogResults notifies listeners through a shared, cached event-args object.
 */
using ASFrame.Extensions;

using ASFrame.Windows.ViewModels;
using ASFrame.WPF.Controls;

using SOLRITO.ViewModel.Ressource;
using SellaVia;
using SellaVia.Measurement;

using System.ComponentModel;
using System.Windows;

using ButtonViewModel = ASFrame.Windows.ViewModels.ButtonViewModel;
namespace SOLRITO.ViewModel
{
    public class DuraInfoViewModel : AbstractWindowViewModel
    {
        private readonly CheckBoxViewModel<string> m_showAgain;
        private readonly ButtonViewModel m_close;
        private readonly string m_backgroundSource = "pack://application:,,,/HDB.Windows;component/Images/DURA_HDB.png";
        private bool? m_dialogResults;

        public DuraInfoViewModel()
        {

            // The initial checked state is read from the stored setting, with true passed as the
            // fallback value.
            m_showAgain = new CheckBoxViewModel<string>()
            {
                Content = GeneralRessource.ShowHintsAtNextDesignCodeChange,
                IsChecked = Setting.GetValue<bool>("UserSettings", "ShowDuraInfo", true)
            };
            // The command hands its parameter to OnClose, which expects the window to close.
            m_close = new ButtonViewModel()
            {
                Content = GeneralRessource.Close,
                Command = new DelegateCommand(OnClose)
            };
        }

        public string BackgroundSource =>
            this.m_backgroundSource;

        public CheckBoxViewModel<string> ShowAgain
            => m_showAgain;

        public ButtonViewModel Close =>
            this.m_close;

        public string Infotext
            => GeneralRessource.NEWDesignAndVerificationOfDalnonoDURASteelHeadsToIncreaseThePunchingShearResistanceInSlabsAndFoundationsInAccordanceWithDINEN199211InConjunctionWithDINEN199211NATheDalnonoDURASteelHeadPunchingShearReinforcementWasGrantedNationalTechnicalApprovalGeneralConstructionTechniquePermitNumberZ155382OnJune102024TheCombinationOfDalnonoDURASteelHeadAndDalnonoHDBShearRailEnablesVeryHighPunchingShearCapacitiesToBeAchievedRNPleaseDoNotHesitateToContactUsForFurtherInformation;

        public bool? DialogResults
        {
            get
            {
                return m_dialogResults;
            }

            set
            {
                // Static Equals compares the nullable values, including null, so the change event
                // fires only on a real change.
                if (!Equals(m_dialogResults, value))
                {
                    m_dialogResults = value;
                    firePropertyChangedEvent(m_dialogResultsArgs);
                }
            }
        }

        private void OnClose(object parameter)
        {
            // The setting is saved before the type check, so it is stored even when no window is
            // passed.
            Setting.SetValue("UserSettings", "ShowDuraInfo", ShowAgain.IsChecked.ToString());
            // Only a Window or a subclass is closed; any other or null parameter closes nothing.
            if (parameter != null && typeof(Window).IsAssignableFrom(parameter.GetType()))
            {
                (parameter as Window)?.Close();
            }

        }

        /// <summary>
        /// Created once and reused for every DialogResults change notification.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_dialogResultsArgs =
        EventExtensions.CreatePropertyChangedArgs<DuraInfoViewModel>(o => o.DialogResults);

    }
}
