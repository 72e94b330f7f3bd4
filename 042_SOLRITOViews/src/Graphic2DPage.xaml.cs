/*
 * Hosts the shared 2D graphic control inside a page bound to a Graphic2DViewModel. A status-bar
 * context menu lets the user pick the linear unit, and a slider sets the reinforcement grid's
 * transparency. The unit menu items are built once from the measurement library's symbols, checked
 * against the view model when the menu opens, and written back on click. While loaded, the page
 * listens to the culture-change command and refreshes its bindings on each change.
 */
using System.Windows;
using System.Windows.Controls;
using System;
using SellaVia.WPF.Controlls;
using SOLRITO.Views.Factories;
using System.Windows.Threading;
using SOLRITO.Contracts;
using SOLRITO.Windows.Commands;
using SOLRITO.Project;
using SellaVia.Measurement;
using System.Globalization;
using SellaVia;


namespace SOLRITO.Views {
    /// <summary>
    /// Graphic2DPage.xaml 的交互逻辑
    /// </summary>
    public partial class Graphic2DPage : UserControl, System.Windows.Markup.IComponentConnector {
        /// <summary>
        /// Created once in the constructor so the same delegate instance can be both added to and
        /// removed from the command's Executed event.
        /// </summary>
        private LanguageChangeEventHandler m_languageChangedEventHandler;
        private IReinforcementGridService reinforcementGridService;

        public Graphic2DPage() {
            this.InitializeComponent();
            this.DataContext = new Graphic2DViewModel(ViewsFactory.Graphic2DController);
            this.m_languageChangedEventHandler = new LanguageChangeEventHandler(this.OnLanguageChanged);
            try {
                // The graphic control is a single shared instance and WPF allows only one visual
                // parent, so it is detached from its previous Decorator before being placed here.
                if (ViewsFactory.Graphic2D.Parent != null) {
                    (ViewsFactory.Graphic2D.Parent as Decorator).Child = null;
                }
                this.GraphicAreaBorder.Child = ViewsFactory.Graphic2D;
            }
            catch (Exception ex) { }
            reinforcementGridService = ApplicationServices.getSingletonService<IReinforcementGridService>();
            InitLinearContextMenu();
        }

        private void InitLinearContextMenu() {
            string[] symbols = MeasurementBase<Linear, MeasurementUnit<Linear>>.GetUnitSymbols();
            // GetUpperBound(0) is the last index, so with three symbols the loop runs for 0, 1 and
            // 2 and every symbol gets a menu item.
            for(int i = 0; i <= symbols.GetUpperBound(0); i++) {
                var item = new MenuItem();
                item.Header = symbols[i];
                LinearMeasureUnit.Items.Add(item);
            }
        }

        private void LinearMeasureUnit_Click(object sender, RoutedEventArgs e) {
            var graphic2DModel = this.DataContext as Graphic2DViewModel;
            // Source is the MenuItem actually clicked; its Header holds the unit symbol string
            // added in InitLinearContextMenu.
            var item = e.Source as MenuItem;
            if(graphic2DModel == null || item == null) {
                return;
            }

            graphic2DModel.LinearUnitSymbol = item.Header.ToString();
        }

        private void StatusBarItem_ContextMenuOpening(object sender, ContextMenuEventArgs e) {
            var graphic2DModel = this.DataContext as Graphic2DViewModel;
            if(graphic2DModel == null) {
                return;
            }

            // Only the item whose header string equals the view model's current symbol is checked,
            // so the marks follow unit changes made elsewhere.
            for(int i = 0; i < LinearMeasureUnit.Items.Count; i++) {
                var item = LinearMeasureUnit.Items[i] as MenuItem;
                item.IsChecked = item.Header.Equals(graphic2DModel.LinearUnitSymbol);
            }
        }

        /// <summary>
        /// Property-changed callback that forwards the new value to the CLR setter, which manages
        /// the Executed subscription.
        /// </summary>
        private static void LanguageCommand(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            var graphic2D = d as Graphic2DPage;
            if(graphic2D != null) {
                graphic2D.LanguageChangeCommand = e.NewValue as ILanguageChangeCommand;
            }
        }

        public static readonly DependencyProperty LanguageChangeCommandProperty = DependencyProperty.Register("LanguageChangeCommand", typeof(ILanguageChangeCommand), typeof(Graphic2DPage),
            new PropertyMetadata(null, new PropertyChangedCallback(LanguageCommand)));

        public ILanguageChangeCommand LanguageChangeCommand {
            get {
                return (ILanguageChangeCommand)GetValue(LanguageChangeCommandProperty);
            }
            set {
                // When commands are swapped, the handler is removed from the old command first, so
                // the page is not left subscribed to a replaced command.
                if(value != this.LanguageChangeCommand) {
                    if(this.LanguageChangeCommand != null) {
                        this.LanguageChangeCommand.Executed -= m_languageChangedEventHandler;
                    }
                    SetValue(LanguageChangeCommandProperty, value);
                    if(value != null) {
                        value.Executed += m_languageChangedEventHandler;
                    }
                }
            }
        }

        private void OnLanguageChanged(object sender, CultureInfo newCulture, CultureInfo oldCulture) {
            // Assigning the same object again would not signal a change, so clearing it to null
            // first makes every binding re-read the view model under the new culture.
            var temp = this.DataContext;
            this.DataContext = null;
            this.DataContext = temp;
        }

        private void Page_Loaded(object sender, RoutedEventArgs e) {
            this.LanguageChangeCommand = CommandProvider.cmdCultureChange;
            // Applies the current culture right away, because the handler only runs on later
            // culture changes.
            OnLanguageChanged(this, CommandProvider.cmdCultureChange.CurrentCulture, null);

            double TransparencyValue = 0;
            // Falls back to 120 when the setting is absent; if the stored text does not parse,
            // TryParse leaves the value at 0.
            double.TryParse(Setting.GetValue("GraphicOptions", "ReinforcementGridAlpha", 120).ToString(), out TransparencyValue);
            this.TransparencySlider.Value = TransparencyValue;

            // Hooked after the initial value is set, so loading the stored transparency neither
            // calls the view model nor forces the grid visible.
            this.TransparencySlider.ValueChanged += OnTransparencyChanged;
        }

        private void Page_Unloaded(object sender, RoutedEventArgs e) {
            // Assigning null detaches the culture handler through the property setter.
            this.LanguageChangeCommand = null;
        }

        //slider value change
        private void OnTransparencyChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            var graphic2DModel = this.DataContext as Graphic2DViewModel;
            if (graphic2DModel != null) {
                // The slider value is truncated to an int, so 87.9 becomes 87; any change also
                // makes a hidden 2D reinforcement grid visible.
                graphic2DModel.OnTransparencyValueChanged((int)TransparencySlider.Value);
                if (!reinforcementGridService.Reinforcement2DVisble) {
                    reinforcementGridService.Reinforcement2DVisble = true;
                }
            }
        }
    }
}
