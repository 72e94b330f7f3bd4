using System.Drawing.Printing;
using System.Windows;
using System.Windows.Forms.Integration;

namespace SellaVia.WPF.Controlls.PrintPreviewDialog
{
    /// <summary>The print preview of a document in a WPF window, at the zoom the caller sets and reads back.</summary>
    public class WPFPrintPreviewDialog : Window
    {
        private readonly System.Windows.Forms.PrintPreviewControl m_preview = new System.Windows.Forms.PrintPreviewControl { AutoZoom = false };

        public WPFPrintPreviewDialog()
        {
            Width = 900;
            Height = 700;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Content = new WindowsFormsHost { Child = m_preview };
        }

        public PrintDocument Document
        {
            get { return m_preview.Document; }
            set { m_preview.Document = value; }
        }

        /// <summary>1.0 is 100 %.</summary>
        public double Zoom
        {
            get { return m_preview.Zoom; }
            set { m_preview.Zoom = value; }
        }
    }
}
