/*
 * A user control that hosts a View3DViewportLayout inside ViewPortPlaceHolder and exposes it
 * through a dependency property and the ILayoutProvider interface. Assigning Layout runs
 * OnViewportChanged. That method detaches the old layout from the panel and its disposing handler.
 * It then binds the new layout's RequestSource to the control's DataContext, applies the layout's
 * initial view, adds it to the panel and subscribes to its disposing event. When a hosted layout
 * raises disposing, a fresh layout replaces it and a zoom-fit is queued. Every swap raises
 * PropertyChanged for Layout.
 */
using ASFrame.Extensions;
using devDept.Eyeshot;
using SOLRITO.Windows.Controls.Graphic3D.ViewModel;
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using MessageBox = System.Windows.MessageBox;
using Size = System.Windows.Size;

namespace SOLRITO.Windows.Controls.Graphic3D.Controls
{
    /// <summary>
    /// Interaction logic for View3D.xaml
    /// </summary>
    public partial class View3D : UserControl, INotifyPropertyChanged,ILayoutProvider
    {
        #region 构造函数
        public View3D()
        {
            InitializeComponent();

            // 创建 Viewport
            this.Layout = new View3DViewportLayout();
        }
        #endregion

        #region ILayoutProvider 接口实 现

        ViewportLayout ILayoutProvider.Layout => Layout;

        #endregion

        #region 属性
        public static readonly DependencyProperty LayoutProperty = DependencyProperty.Register(nameof(Layout), typeof(View3DViewportLayout), typeof(View3D), new PropertyMetadata(null));

        /// <summary>
        /// The event args are built once and reused for every notification, with the property name
        /// taken from ILayoutProvider.Layout.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_layoutArgs = EventExtensions.CreatePropertyChangedArgs<ILayoutProvider>(o => o.Layout);

        public View3DViewportLayout Layout
        {
            get => (View3DViewportLayout)GetValue(LayoutProperty);
            set => SetValue(LayoutProperty, value);
        }
        #endregion

        #region 属性变更
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property == LayoutProperty)
            {
                OnViewportChanged((View3DViewportLayout)e.OldValue,(View3DViewportLayout)e.NewValue);
            }
            base.OnPropertyChanged(e);
        }

        private void OnViewportChanged(View3DViewportLayout oldValue, View3DViewportLayout newValue)
        {
            if (oldValue != null)
            {
                this.ViewPortPlaceHolder.Children.Remove(oldValue);
                // A new delegate instance still removes the earlier handler, because delegates
                // compare by target and method.
                oldValue.RemoveHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnViewportDisposing));
            }

            if (newValue != null)
            {
                // A Binding with no path binds RequestSource to the inherited DataContext itself.
                newValue.SetBinding(View3DViewportLayout.RequestSourceProperty, new Binding());
                newValue.SetView(newValue.InitialView);
                this.ViewPortPlaceHolder.Children.Add(newValue);
                // By the time OnPropertyChanged runs, Layout already returns newValue, so this
                // subscribes the layout that was just added.
                Layout.AddHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnViewportDisposing));
            }

            // 通知属性变更
            firePropertyChangedEvent(m_layoutArgs);
        }

        private void OnViewportDisposing(object sender, RoutedEventArgs e)
        {
            // Without a main window, no replacement layout is created.
            if (Application.Current.MainWindow == null)
                return;

            // 重新创建视口
            Layout = new View3DViewportLayout();
            // The zoom-fit is queued on the dispatcher rather than run at once, and the main
            // window is checked again when it runs.
            Application.Current.Dispatcher.BeginInvoke(new Action(() =>
            {
                if (Application.Current.MainWindow != null)
                {
                    try
                    {
                        Layout.ZoomFit();
                    }
                    catch
                    {
                    }
                }
            }));
        }
        #endregion

        #region 属性变更事件
        public event PropertyChangedEventHandler PropertyChanged;

        protected void firePropertyChangedEvent(PropertyChangedEventArgs args)
        {
            // With no subscribers, the null-conditional call simply does nothing.
            this.PropertyChanged?.Invoke(this, args);
        }
        #endregion
    }
}
