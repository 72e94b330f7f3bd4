/*
 * A dialog window that moves to a point the caller sets through Location once it has loaded. It
 * focuses and selects all of DimensionLineText so that typing replaces the text. Escape closes the
 * window, and Enter raises OkButton's Click event as though the button were pressed.
 */
using System.Windows;
using System.Windows.Input;

namespace SOLRITO.Windows.Controls.Graphic3D.Controls
{
    public partial class DimEditor : Window
    {
        Point locationPt;
        public DimEditor()
        {
            InitializeComponent();
        }

        public Point Location
        {
            get { return locationPt; }
            set { locationPt = value; }
        }
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Location must be set before the window loads, because it is applied only in this
            // Loaded handler.
            Top = locationPt.Y;
            Left = locationPt.X;
            DimensionLineText.Focus();
            DimensionLineText.SelectAll();
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        private void Window_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            if (e.Key == Key.Escape)
                Close();
            if (e.Key == Key.Enter)
                this.OkButton.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent));
        }
    }
}
