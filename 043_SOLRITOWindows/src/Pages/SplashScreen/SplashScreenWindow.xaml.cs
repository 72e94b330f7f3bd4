/*
 * Shows the startup splash window, where the user can pick a language and start, and records in
 * Aborted whether the start went ahead. The constructor titles the window from the entry
 * assembly's description, binds a SplashScreenViewModel and decides whether to embed a
 * registration control. A start can come from the Start button or from the registration control's
 * OkStart event, and both take the same path: the view model's Start runs, then the window closes.
 */
namespace SOLRITO.Windows.Pages.SplashScreen
{
    using System;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Reflection;
    using System.Windows;
    using SOLRITO.ViewModel;
    using SOLRITO.Windows.Commands;
    using System.Windows.Input;
    using SellaVia.SoftReg;
    using SellaVia.SoftReg.Auto;

    /// <summary>
    /// Interaktionslogik für SplashScreenWindow.xaml
    /// </summary>
    public partial class SplashScreenWindow
    {
        /// <summary>
        /// Starts as true and turns false only when the view model's Start succeeds, so closing the
        /// window any other way counts as aborted.
        /// </summary>
        private bool aborted = true;
        private bool localEnvironment = SellaVia.Environments.GetTypeOfRuntimeEnvironment().Equals("Local");

        private SplashScreenViewModel m_viewModel;
        private bool startWithSoftReg;

        public SplashScreenWindow()
        {
            this.InitializeComponent();
            var description = ((AssemblyDescriptionAttribute)Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0]).Description;
            this.Title = "SOLRITO " + description;
            this.m_viewModel = new SplashScreenViewModel();
            this.DataContext = this.m_viewModel;
            this.CheckVersionLimit();
        }

        private void CheckVersionLimit()
        {
            string[] commandLineArgs = Environment.GetCommandLineArgs();
            // Any argument containing "/-t" turns the registration check off.
            this.startWithSoftReg = !commandLineArgs.Where(n => Regex.IsMatch(n, @"\/-t")).Any();
            if (!this.startWithSoftReg || !this.localEnvironment)
            {
                this.DalnonoRegistrationBorder.Visibility = Visibility.Collapsed;
                return;
            }
            // When the factory returns null, the border's visibility is left as the markup set it.
            IHDSoftReg softReg = SRFactory.SoftReg();
            if (softReg != null)
            {
                // The non-short-circuit "|" evaluates both sides. The control is shown when the
                // settings check fails or fewer than 30 units of term remain, for example a
                // RemainingTerm of 29.
                if (!softReg.CheckFromSettings() | softReg.RemainingTerm < 30)
                {
                    RegistrationControl reg = new RegistrationControl(softReg, true, false, true, false, "");
                    reg.InitializeComponent();
                    this.DalnonoRegistrationBorder.Child = reg;
                    this.DalnonoRegistrationBorder.Visibility = Visibility.Visible;
                    // Routes the control's start through the Start button path, so the Aborted
                    // handling is shared.
                    reg.OkStart += (s, e) => { StartButton_Click(s, null); };
                    reg.Canceling += (s, e) => { Close(); };
                    // The view model is told first, and then the bindings are refreshed so they
                    // read the new culture.
                    reg.CurrentCultureChanged += (s, e) => { m_viewModel.OnLanguageChanged(null); OnLanguageChanged(s, null); };
                    return;
                }
                this.DalnonoRegistrationBorder.Visibility = Visibility.Collapsed;
                return;
            }
        }

        public bool Aborted
        {
            get { return this.aborted; }
        }

        private void StartButton_Click(object sender, RoutedEventArgs e)
        {
            if (this.m_viewModel != null)
            {
                this.aborted = !this.m_viewModel.Start();
            }
            this.Close();
        }

        private void DalnonoRegistrationBorder_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Hidden rather than Collapsed keeps the layout space while the registration control
            // is showing.
            this.StartButton.Visibility = this.DalnonoRegistrationBorder.Visibility == Visibility.Visible ? Visibility.Hidden : Visibility.Visible;
            this.LanguageComboBox.Visibility = this.StartButton.Visibility;
        }

        private void DalnonoRegistrationView_Canceled(object sender, EventArgs e)
        {
            Close();
        }

        private void ComboBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // The culture is taken from the country at SelectedCountryIndex, and the command runs
            // only if it reports it can execute.
            if (CommandProvider.cmdCultureChange.CanExecute(m_viewModel.Countries[m_viewModel.SelectedCountryIndex].CultureInfo))
            {
                CommandProvider.cmdCultureChange.Execute(m_viewModel.Countries[m_viewModel.SelectedCountryIndex].CultureInfo);
            }
        }

        public void Close()
        {
            base.Close();
        }

        private void OnLanguageChanged(object sender, EventArgs e)
        {
            var bindings = this.DataContext;
            // Clearing and then restoring the same DataContext makes every binding re-read its
            // source, which picks up text in the new language.
            this.DataContext = null;
            this.DataContext = bindings;
        }

        private void Image_MouseDown(object sender, MouseButtonEventArgs e)
        {
            AboutWindow aboutWindow = new AboutWindow();
            aboutWindow.ShowDialog();
        }

        private void DalnonoRegistrationView_Started(object sender, EventArgs e)
        {
            this.StartButton_Click(sender, null);
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            this.Activate();
        }

        private void Window_Initialized(object sender, EventArgs e)
        {
            // Together with ContentRendered, this keeps the window on top only until its first
            // render, after which it layers normally.
            this.Topmost = true;
        }

        private void Window_ContentRendered(object sender, EventArgs e)
        {
            this.Topmost = false;
        }
    }

}
