/*
 * Each time the attached viewport raises Loaded, this redraws it and zooms it to fit its contents;
 * Loaded can fire again if the control re-enters the visual tree.
 */
using System.Windows;
using System.Windows.Interactivity;
using SOLRITO.Windows.Controls.Graphic3D.Controls;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    class LoadedBehavior : Behavior<View3DViewportLayout>
    {
        public LoadedBehavior()
        {
        }
        protected override void OnAttached()
        {
            AssociatedObject.AddHandler(FrameworkElement.LoadedEvent, new RoutedEventHandler(OnLoaded));
            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.RemoveHandler(FrameworkElement.LoadedEvent, new RoutedEventHandler(OnLoaded));
            base.OnDetaching();
        }

        void OnLoaded(object sender, RoutedEventArgs e)
        {
            if (AssociatedObject != null)
            {
                try
                {
                    // An exception from either call is written to standard error and not rethrown,
                    // so it never leaves the Loaded handler. If Invalidate throws, ZoomFit is
                    // skipped.
                    AssociatedObject.Invalidate();//重绘图形
                    AssociatedObject.ZoomFit();//把所有图形调整为合适大小
                }
                catch (System.Exception ex)
                {
                    System.Console.Error.WriteLine(ex.Message);
                }
            }
        }
    }
}
