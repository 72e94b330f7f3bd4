/*
 * Hosts a Windows Forms view/edit form inside this WPF control and adds a status-bar menu for
 * choosing the linear measure unit. The constructor builds one AllPlanGraphic and passes its
 * MainControl both to the view model and to a WindowsFormsHost, so both work on the same form.
 * Changes to the ServiceContainer and Model dependency properties are passed on to that form.
 * Loaded subscribes to the culture-change command and Unloaded unsubscribes. Each culture change
 * resets DataContext so bindings pick up the new language.
 */
using SOLRITO.AllPlan.Contracts;
using SOLRITO.Windows.Commands;
using SellaVia.Measurement;
using SellaVia.WPF.Controlls;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms.Integration;

namespace SOLRITO.AllPlan.UI
{
    /// <summary>Interaction logic for Graphic3DControl.xaml</summary>
    public partial class Graphic3DControl : UserControl
    {
        /// <summary>
        /// The change callback LanguageCommand routes values set through SetValue or a binding back
        /// into the CLR setter. The setter's equality check stops that from looping.
        /// </summary>
        public static readonly DependencyProperty LanguageChangeCommandProperty = DependencyProperty.Register("LanguageChangeCommand",
            typeof(ILanguageChangeCommand), typeof(Graphic3DControl), new PropertyMetadata(null, LanguageCommand));

        public static readonly DependencyProperty ServiceContainerProperty = DependencyProperty.Register("ServiceContainer",
           typeof(SOLRITO.Contracts.IApplicationService), typeof(Graphic3DControl));

        public static readonly DependencyProperty ModelProperty = DependencyProperty.Register("Model",
         typeof(IAllPlanModel), typeof(Graphic3DControl));

        /// <summary>
        /// Created once in the constructor so that += and -= always use the same delegate instance;
        /// a new delegate on each call would never be detached.
        /// </summary>
        private LanguageChangeEventHandler m_languageChangedEventHandler;
        public Graphic3DControl()
        {
            this.InitializeComponent();
            AllPlanGraphic g3d = new AllPlanGraphic();
            // The view model wraps the same form instance that is hosted below, so both act on one
            // graphic.
            this.DataContext = new Graphic3DViewModel(g3d.MainControl);

            this.m_languageChangedEventHandler = new LanguageChangeEventHandler(this.OnLanguageChanged);

            WindowsFormsHost host = new WindowsFormsHost();
            host.Name = "GraphicHost";
            frmAllPlanViewEdit ctrlViewGraphicControl = g3d.MainControl;
            // A Form can only be parented inside the host once it is not top-level, and removing
            // the border keeps it from looking like a separate window.
            ctrlViewGraphicControl.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            ctrlViewGraphicControl.TopLevel = false;
            ctrlViewGraphicControl.Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlViewGraphicControl.Show();
            host.Child = ctrlViewGraphicControl;

            // OnPropertyChanged relies on this layout: GraphicAreaBorder.Child is this Grid and
            // the host is its first child.
            Grid grid = new Grid();
            grid.Children.Add(host);
            this.GraphicAreaBorder.Child = grid;

            this.InitLinearContextMenu();
        }

        public ILanguageChangeCommand LanguageChangeCommand
        {
            get => this.GetValue(LanguageChangeCommandProperty) as ILanguageChangeCommand;
            set
            {
                // When the property callback calls this setter, GetValue already returns the new
                // value, so this check ends the round trip without subscribing twice.
                if (value != this.LanguageChangeCommand)
                {
                    if (this.LanguageChangeCommand != null)
                    {
                        // Detach from the old command before replacing it, or it would keep
                        // raising OnLanguageChanged on this control.
                        this.LanguageChangeCommand.Executed -= this.m_languageChangedEventHandler;
                    }

                    this.SetValue(LanguageChangeCommandProperty, value);

                    if (value != null)
                    {
                        value.Executed += this.m_languageChangedEventHandler;
                    }
                }
            }
        }

        public SOLRITO.Contracts.IApplicationService ServiceContainer
        {
            get => (SOLRITO.Contracts.IApplicationService)this.GetValue(ServiceContainerProperty);
            set => this.SetValue(ServiceContainerProperty, value);
        }

        public IAllPlanModel Model
        {
            get => (IAllPlanModel)this.GetValue(ModelProperty);
            set => this.SetValue(ModelProperty, value);
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property == ServiceContainerProperty)
            {
                // Finds the hosted form through the Grid built in the constructor and gives it the
                // new service container.
                WindowsFormsHost host = ((Grid)this.GraphicAreaBorder.Child).Children[0] as WindowsFormsHost;
                if (host != null)
                {
                    (host.Child as frmAllPlanViewEdit).ServiceContainer = (SOLRITO.Contracts.IApplicationService)e.NewValue;
                }
            }
            else if (e.Property == ModelProperty)
            {
                WindowsFormsHost host = ((Grid)this.GraphicAreaBorder.Child).Children[0] as WindowsFormsHost;
                if (host != null)
                {
                    (host.Child as frmAllPlanViewEdit).Model = (IAllPlanModel)e.NewValue;
                }
            }
            else
            {
                // The base method is reached only for properties other than ServiceContainer and
                // Model.
                base.OnPropertyChanged(e);
            }
        }

        private void InitLinearContextMenu()
        {
            // Adds one MenuItem per unit symbol, with the symbol string as its header.
            // GetUpperBound(0) is the last index, so the loop covers every symbol.
            string[] symbols = Linear.GetUnitSymbols();
            for (int i = 0; i <= symbols.GetUpperBound(0); i++)
            {
                MenuItem item = new MenuItem();
                item.Header = symbols[i];
                this.LinearMeasureUnit.Items.Add(item);
            }
        }

        private void LinearMeasureUnit_Click(object sender, RoutedEventArgs e)
        {
            Graphic3DViewModel viewModel = this.DataContext as Graphic3DViewModel;
            // e.Source is the menu item that was clicked; its header text becomes the view model's
            // current unit.
            MenuItem item = e.Source as MenuItem;
            if (viewModel == null || item == null)
            {
                return;
            }

            viewModel.LinearUnitSymbol = item.Header.ToString();
        }

        private void StatusBarItem_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            Graphic3DViewModel viewModel = this.DataContext as Graphic3DViewModel;
            if (viewModel == null)
            {
                return;
            }

            // Ticks only the item whose header equals the view model's current symbol. Because the
            // headers are strings, Equals compares by value.
            for (int i = 0; i < this.LinearMeasureUnit.Items.Count; i++)
            {
                MenuItem item = this.LinearMeasureUnit.Items[i] as MenuItem;

                item.IsChecked = item.Header.Equals(viewModel.LinearUnitSymbol);
            }
        }
        private static void LanguageCommand(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Graphic3DControl view = d as Graphic3DControl;
            if (view != null)
            {
                view.LanguageChangeCommand = e.NewValue as ILanguageChangeCommand;
            }
        }

        /// <summary>
        /// Setting DataContext to null and back forces every binding to re-read its source, so
        /// culture-dependent text refreshes. Both culture arguments are ignored.
        /// </summary>
        private void OnLanguageChanged(object sender, System.Globalization.CultureInfo newCulture, System.Globalization.CultureInfo oldCulture)
        {
            object oldContext = this.DataContext;
            this.DataContext = null;
            this.DataContext = oldContext;
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            // Subscribe first, then refresh once straight away so the control shows the current
            // culture without waiting for the next change.
            this.LanguageChangeCommand = CommandProvider.cmdCultureChange;

            this.OnLanguageChanged(this, CommandProvider.cmdCultureChange.CurrentCulture, null);
        }

        private void Page_Unloaded(object sender, RoutedEventArgs e)
        {
            // Setting null goes through the setter and removes the handler from the command.
            this.LanguageChangeCommand = null;
        }
    }
}
