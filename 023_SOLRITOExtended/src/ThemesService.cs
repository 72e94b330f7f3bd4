using System.Collections.Generic;
using System.ComponentModel;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// The theme of the program's own views and the Telerik theme the main window loads; the
    /// themes are those the main window sets for its Telerik themes.
    /// </summary>
    [Service]
    public class ThemesService : IThemesService, INotifyPropertyChanged
    {
        private static readonly string[] s_themes = { "Default", "Aero", "Black", "Dalnono" };

        private string m_theme = "Default";
        private string m_telerikTheme = "Default";

        public event PropertyChangedEventHandler PropertyChanged;

        public string Theme
        {
            get => m_theme;
            set
            {
                if (m_theme != value) {
                    m_theme = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Theme)));
                }
            }
        }

        public string TelerikTheme
        {
            get => m_telerikTheme;
            set
            {
                if (m_telerikTheme != value) {
                    m_telerikTheme = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(TelerikTheme)));
                }
            }
        }

        public IEnumerable<string> Themes => s_themes;

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }
    }
}
