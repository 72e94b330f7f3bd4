using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using SOLRITO.Contracts;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// ReinforcementOptions.xaml 的互動邏輯
    /// </summary>
    public partial class ReinforcementOptions : Window
    {
        public ReinforcementOptions()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Opens the editor matching the element's interfaces. An element implementing more than
        /// one of them gets each matching dialog in turn. The options view model is then notified
        /// with an empty property name after every double-click, whether or not any dialog was
        /// shown or confirmed.
        /// </summary>
        private void ListBoxItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            var element = ((ListBoxItem)sender).Content;
            if (element is IReinforcementGridBasicGridOptions)
            {
                // CurrentOptions is set to the clone this dialog is editing, so sub-dialog edits
                // go into the options that are hashed when this dialog closes.
                var dlg = new BasicGridOptions();
                ((BasicGridViewModel)dlg.DataContext).LoadOptions(element as IReinforcementGridBasicGridOptions);
                ((BasicGridViewModel)dlg.DataContext).CurrentOptions = ((ReinforcementOptionsViewModel)DataContext).CurrentOptions;
                dlg.ShowDialog();
            }
            if (element is IReinforcementGridMeshOptions)
            {
                var dlg = new MattingOptions();
                ((ReinforcementMeshViewModel)dlg.DataContext).LoadOptions(element as IReinforcementGridMeshOptions);
                ((ReinforcementMeshViewModel)dlg.DataContext).CurrentOptions = ((ReinforcementOptionsViewModel)DataContext).CurrentOptions;
                dlg.ShowDialog();
            }
            if (element is IReinforcementGridSingleStaveOptions)
            {
                var dlg = new SingleStaveOptions();
                ((SingleStaveViewModel)dlg.DataContext).LoadOptions(element as IReinforcementGridSingleStaveOptions);
                ((SingleStaveViewModel)dlg.DataContext).CurrentOptions = ((ReinforcementOptionsViewModel)DataContext).CurrentOptions;
                dlg.ShowDialog();
            }

            ((ReinforcementOptionsViewModel)DataContext).ModelPropertyChanged(this, new PropertyChangedEventArgs(""));
        }
    }
}
