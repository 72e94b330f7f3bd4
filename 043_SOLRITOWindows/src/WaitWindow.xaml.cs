/*
 * A wait window that starts the sbdLabelRotation storyboard from its own resources and closes when
 * Escape is pressed or the left mouse button goes down anywhere on it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace SOLRITO.Windows
{
    /// <summary>
    /// WaitWindow.xaml 的互動邏輯
    /// </summary>
    public partial class WaitWindow : Window
    {
        public WaitWindow()
        {
            InitializeComponent();

            ((Storyboard)FindResource("sbdLabelRotation")).Begin(this);

            UpdateLayout();

            this.KeyDown += (sender, e) =>
            {
                if (e.Key == Key.Escape)
                {
                    this.Close();
                }
            };

            this.MouseLeftButtonDown += (sender, e) =>
            {
                this.Close();
            };
        }
    }
}
