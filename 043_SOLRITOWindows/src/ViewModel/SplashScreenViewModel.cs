using System.Collections.Generic;
using System.Threading;
using SellaVia.Globalization;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the splash window: the languages the program is offered in, with the one
    /// of the user interface selected.
    /// </summary>
    public class SplashScreenViewModel : ViewModelBase
    {
        public SplashScreenViewModel()
            : base(false, false, false, false)
        {
            int count;
            foreach (CultureInfoDisplayItem language in new LanguageCollector().GetLanguages(LanguageCollector.LanguageNameDisplay.Native, out count))
            {
                if (ProgramProperties.UI_Languages.Contains(language.CultureInfo.Name))
                    Countries.Add(new Country(language.CultureInfo, language.DisplayName, null));
            }
            SelectedCountryIndex = Countries.FindIndex(country => country.CultureInfo.Equals(Thread.CurrentThread.CurrentUICulture));
        }

        public List<Country> Countries { get; } = new List<Country>();

        public int SelectedCountryIndex { get; set; }

        /// <summary>
        /// The texts follow the language chosen in the registration control.
        /// </summary>
        public void OnLanguageChanged(object sender)
        {
            RefreshLanguage();
        }

        /// <summary>
        /// The start goes on: the splash offers its Start button only once the registration has
        /// passed or is not asked for.
        /// </summary>
        public bool Start()
        {
            return true;
        }
    }
}
