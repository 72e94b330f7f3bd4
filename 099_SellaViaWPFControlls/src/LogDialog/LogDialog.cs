using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace SellaVia.WPF.Controlls.LogDialog
{
    /// <summary>Shows a log file of the program's user data folder (e.g. HDB.log).</summary>
    public class LogDialog : Window
    {
        private readonly TextBox m_text = new TextBox
        {
            IsReadOnly = true,
            TextWrapping = TextWrapping.NoWrap,
            HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
            VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        };

        public LogDialog()
        {
            Width = 800;
            Height = 600;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Content = m_text;
        }

        /// <summary>
        /// Shows the file named relative to the user data folder; a file not written yet shows
        /// empty.
        /// </summary>
        public void DisplayRelative(string fileName)
        {
            string path = Path.Combine(Environments.UserDataDirectory, fileName);
            Title = path;
            m_text.Text = File.Exists(path) ? File.ReadAllText(path) : string.Empty;
            if (Application.Current != null && Application.Current.MainWindow != this)
                Owner = Application.Current.MainWindow;
            ShowDialog();
        }
    }
}
