using System;
using System.Windows;
using System.Windows.Controls;

namespace SellaVia.Update.WpfDialog
{
    /// <summary>
    /// The update dialog: shows the version of the running program and, where the update source
    /// offers a newer one, that version (see <see cref="BackgroundUpdateCheck"/>).
    /// </summary>
    public class UpdateWindow : Window
    {
        public UpdateWindow()
        {
            Title = "Update";
            SizeToContent = SizeToContent.WidthAndHeight;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        public bool? ShowDialog(Version version)
        {
            var ok = new Button { Content = "OK", IsDefault = true, IsCancel = true, MinWidth = 75, Margin = new Thickness(4), HorizontalAlignment = HorizontalAlignment.Right };
            var panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new TextBlock { Text = version.ToString() });
            Version newer = BackgroundUpdateCheck.NewerVersion(version);
            if (newer != null)
                panel.Children.Add(new TextBlock { Text = "Update: " + newer, FontWeight = FontWeights.Bold });
            panel.Children.Add(ok);
            Content = panel;
            if (Application.Current != null && Application.Current.MainWindow != this)
                Owner = Application.Current.MainWindow;
            return ShowDialog();
        }
    }
}
