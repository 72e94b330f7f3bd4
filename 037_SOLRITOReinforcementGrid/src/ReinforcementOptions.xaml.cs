/*
 * Modal dialog for editing a cloned set of reinforcement grid options held by its
 * ReinforcementOptionsViewModel. Two add buttons, one for the upper layer and one for the lower,
 * offer menu items that each create a new element of one kind and open its editor. Remove, move
 * and edit commands on listed elements are passed to the view model. Apply closes the window with
 * a true result, which the caller combines with its own hash comparison.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.WPF.Controlls;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// ReinforcementOptions.xaml 的互動邏輯
    /// </summary>
    public partial class ReinforcementOptions : Window
    {
        /// <summary>
        /// InitializeComponent must come first so that the named buttons exist before their menus
        /// are filled. The texts are looked up by the listed resource names.
        /// </summary>
        public ReinforcementOptions()
        {
            InitializeComponent();
            Title = Ressource.ReinforcementGrid.WindowTitle;
            ResourceTexts.Fill(this, "UpperReinforcement", "LowerReinforcement", "NomCx", "NomCy", "Apply", "Cancel");
            // The first button adds elements Above and the second adds them Below.
            FillAddMenu(bnAddReinforcementElement, ReinforcementElementPosition.Above);
            FillAddMenu(bnAddReinforcementElement2, ReinforcementElementPosition.Below);
        }

        /// <summary>
        /// The add button's menu makes a new element of the chosen kind in the button's layer and
        /// opens its editor; the element joins the options when its editor is confirmed.
        /// </summary>
        private void FillAddMenu(SplitButton button, ReinforcementElementPosition position)
        {
            button.Content = Ressource.ReinforcementGrid.AddElement;
            button.ContextMenu = new ContextMenu();
            // Each lambda captures its layer and builds a fresh element on every click, so
            // repeated clicks never share an instance.
            button.ContextMenu.Items.Add(NewMenuItem(Ressource.ReinforcementGrid.BasicGrid, () => new ReinforcementBasicGridOptions { ReinforcementElementPosition = position }));
            button.ContextMenu.Items.Add(NewMenuItem(Ressource.ReinforcementGrid.Mesh, () => new ReinforcementMeshOptions { ReinforcementElementPosition = position }));
            button.ContextMenu.Items.Add(NewMenuItem(Ressource.ReinforcementGrid.SingleStaves, () => new ReinforcementSingleStaveOptions { ReinforcementElementPosition = position }));
        }

        private MenuItem NewMenuItem(string header, Func<IReinforcementGridElementOptions> newElement)
        {
            MenuItem item = new MenuItem { Header = header };
            // The factory runs at click time, not when the menu is built.
            item.Click += (sender, e) => EditElement(newElement());
            return item;
        }

        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult on a modally shown window closes it, and ShowDialog then
            // returns true.
            DialogResult = true;
        }

        private void Element_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The commands are enabled only when the parameter is an element, so the casts in the
            // Executed handlers below never see null or another type.
            e.CanExecute = e.Parameter is IReinforcementGridElementOptions;
        }

        private void RemoveReinforcementElement_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            ((ReinforcementOptionsViewModel)DataContext).Remove((IReinforcementGridElementOptions)e.Parameter);
        }

        /// <summary>
        /// Passes -1 here and +1 in MoveDown. The view model decides what happens at the ends of
        /// the list.
        /// </summary>
        private void MoveUp_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            ((ReinforcementOptionsViewModel)DataContext).Move((IReinforcementGridElementOptions)e.Parameter, -1);
        }

        private void MoveDown_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            ((ReinforcementOptionsViewModel)DataContext).Move((IReinforcementGridElementOptions)e.Parameter, 1);
        }

        private void ListBoxItem_MouseDoubleClick(object sender, RoutedEventArgs e)
        {
            // The item's content is the bound element. Content matching none of the interfaces
            // opens no editor but still sends the notification.
            EditElement(((ListBoxItem)sender).Content);
        }

        /// <summary>
        /// Opens the editor matching the element's interfaces. An element implementing more than
        /// one of them gets each matching dialog in turn. The options view model is then notified
        /// with an empty property name after every edit, whether or not any dialog was
        /// shown or confirmed.
        /// </summary>
        private void EditElement(object element)
        {
            if (element is IReinforcementGridBasicGridOptions)
            {
                // The editor gets both the element and the whole current options that the dialog
                // is editing.
                var dlg = new BasicGridOptions();
                ((BasicGridViewModel)dlg.DataContext).LoadOptions(element as IReinforcementGridBasicGridOptions);
                ((BasicGridViewModel)dlg.DataContext).CurrentOptions = ((ReinforcementOptionsViewModel)DataContext).CurrentOptions;
                // The dialog result is ignored here. Each editor's view model handles confirmation
                // itself.
                dlg.ShowDialog();
            }
            if (element is IReinforcementGridMeshOptions)
            {
                var dlg = new MattingOptions();
                ((ReinforcementMeshViewModel)dlg.DataContext).LoadOptions(element as IReinforcementGridMeshOptions);
                ((ReinforcementMeshViewModel)dlg.DataContext).CurrentOptions = ((ReinforcementOptionsViewModel)DataContext).CurrentOptions;
                // Shown after the basic grid editor if the element also implements the mesh
                // interface.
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
