namespace SOLRITO.ViewModel
{
    using System.Collections.Generic;
    using System.Threading;
    using SOLRITO.Project;
    using SellaVia.Globalization;

    /// <summary>
    /// The view model of the splash window: the languages the program is offered in, as the
    /// language menu (UnitCasesViewModel) lists them, with the one of the user interface selected.
    /// </summary>
    public class SplashScreenViewModel : ViewModelBase
    {
        private readonly List<Country> m_countries = new List<Country>();

        public SplashScreenViewModel()
            : base(false, false, false, false)
        {
            int count;
            foreach (CultureInfoDisplayItem language in new LanguageCollector().GetLanguages(LanguageCollector.LanguageNameDisplay.Native, out count))
            {
                if (language.CultureInfo.Name.IndexOf("-") > -1 && ProgramProperties.UI_Languages.Contains(language.CultureInfo.Name))
                    m_countries.Add(new Country(language.CultureInfo, language.DisplayName, null));
            }
            SelectedCountryIndex = m_countries.FindIndex(country => country.CultureInfo.Equals(Thread.CurrentThread.CurrentUICulture));
        }

        public List<Country> Countries
        {
            get { return m_countries; }
        }

        /// <summary>The entry of Countries chosen in the window; -1 while none is.</summary>
        public int SelectedCountryIndex { get; set; }

        /// <summary>The texts follow the language chosen in the registration control.</summary>
        public void OnLanguageChanged(object sender)
        {
            RefreshLanguage();
        }

        /// <summary>
        /// The start goes on. The window calls it from its Start button, which it offers only once
        /// the registration has passed or is not asked for, and from the registration's own start.
        /// </summary>
        public bool Start()
        {
            return true;
        }
    }
}
