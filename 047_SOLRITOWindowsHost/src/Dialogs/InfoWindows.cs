using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using SellaVia;
using SOLRITO.ViewModel;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.Windows.Dialogs
{
    /// <summary>
    /// The notice on the DURA steel heads that the host window shows at start: the text of its view
    /// model, the "show again" box and the close button, which keeps the box's choice
    /// (UserSettings/ShowDuraInfo).
    /// </summary>
    public class DuraInfoWindow : Window
    {
        public DuraInfoWindow()
        {
            var viewModel = new DuraInfoViewModel();
            DataContext = viewModel;
            Title = "HDB";
            SizeToContent = SizeToContent.WidthAndHeight;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            var showAgain = new CheckBox { Content = viewModel.ShowAgain.Content, Margin = new Thickness(4) };
            showAgain.SetBinding(ToggleButton.IsCheckedProperty, new Binding("ShowAgain.IsChecked"));
            var close = new Button { Content = viewModel.Close.Content, Command = viewModel.Close.Command, CommandParameter = this, MinWidth = 75, Margin = new Thickness(4), HorizontalAlignment = HorizontalAlignment.Right };

            var panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new TextBlock { Text = viewModel.Infotext, TextWrapping = TextWrapping.Wrap, MaxWidth = 500 });
            panel.Children.Add(showAgain);
            panel.Children.Add(close);
            Content = panel;
        }
    }

    /// <summary>
    /// The notice on the HDB-Z steel shear heads that the host window shows at start in Germany and
    /// Austria, until its "show again" box is cleared (UserSettings/ShowHdbZInfo).
    /// </summary>
    public class HdbZInfoWindow : Window
    {
        public HdbZInfoWindow()
        {
            Title = "HDB-Z";
            SizeToContent = SizeToContent.WidthAndHeight;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            var showAgain = new CheckBox { Content = GeneralRessource.ShowHintsAtNextDesignCodeChange, IsChecked = Setting.GetValue<bool>("UserSettings", "ShowHdbZInfo", true), Margin = new Thickness(4) };
            var close = new Button { Content = GeneralRessource.Close, MinWidth = 75, Margin = new Thickness(4), HorizontalAlignment = HorizontalAlignment.Right };
            close.Click += (sender, e) => Close();
            Closed += (sender, e) => Setting.SetValue("UserSettings", "ShowHdbZInfo", showAgain.IsChecked.ToString());

            var panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new TextBlock { Text = SOLRITO.Windows.Properties.Resources.AlternativelyVerifyTheDesignSituationWithDalnonoHDBZSteelshearheadPunchingShearReinforcement, TextWrapping = TextWrapping.Wrap, MaxWidth = 500 });
            panel.Children.Add(showAgain);
            panel.Children.Add(close);
            Content = panel;
        }
    }
}
