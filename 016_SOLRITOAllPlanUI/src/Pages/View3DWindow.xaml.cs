/*
 * WPF window that holds an application service and a plan model as dependency properties and hands
 * each new value to its graphic element. OnPropertyChanged picks out changes to those two
 * properties and passes them on, while other property changes go to the base Window handling.
 */
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.AllPlan.Contracts;

namespace SOLRITO.AllPlan.UI.Pages
{
    /// <summary>
    /// View3DWindow.xaml 的互動邏輯
    /// </summary>
    public partial class View3DWindow : Window, IAllPlanWindow
    {
        /// <summary>
        /// Registered without metadata, so the default is null and changes are seen only through
        /// OnPropertyChanged below.
        /// </summary>
        public static readonly DependencyProperty ServiceContainerProperty = DependencyProperty.Register("ServiceContainer", typeof(IApplicationService), typeof(View3DWindow));
        public static readonly DependencyProperty ModelProperty = DependencyProperty.Register("Model", typeof(IAllPlanModel), typeof(View3DWindow));
        public View3DWindow()
        {
            InitializeComponent();
        }
        #region Property

        public IApplicationService ServiceContainer { get { return (IApplicationService)GetValue(ServiceContainerProperty); } set { SetValue(ServiceContainerProperty, value); } }
        public IAllPlanModel Model { get { return (IAllPlanModel)GetValue(ModelProperty); } set { SetValue(ModelProperty, value); } }

        /// <summary>
        /// Pushes values only on change, so graphic gets nothing until a property is first set, and
        /// setting an equal value pushes nothing again.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if(e.Property == ServiceContainerProperty)
            {
                graphic.ServiceContainer = (IApplicationService)e.NewValue;
            }
            else if(e.Property == ModelProperty)
            {
                graphic.Model = (IAllPlanModel)e.NewValue;
            }
            else base.OnPropertyChanged(e);
        }
        #endregion
        #region IComponent
        /// <summary>
        /// Explicit implementation routing IAllPlanWindow callers to Window.Close.
        /// </summary>
        void IAllPlanWindow.Close()
        {
            Close();
        }
        #endregion
    }
}
