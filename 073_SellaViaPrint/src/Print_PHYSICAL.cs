using System;
using System.Drawing;
using System.Drawing.Printing;

namespace SellaVia
{
    /// <summary>
    /// The printer page in millimetres: Margins are measured from the paper edge, MarginBounds is
    /// the area inside them in the coordinates of the printer's Graphics, whose origin lies at the
    /// printer's physical (hard) margin.
    /// </summary>
    public class Print_PHYSICAL
    {
        private const float MmPerHundredthInch = 0.254f;

        /// <summary>Left, right, top and bottom margin in millimetres.</summary>
        public Margins Margins { get; } = new Margins(25, 10, 10, 20);

        public RectangleF MarginBounds { get; private set; } = new RectangleF(25, 10, 175, 267);

        public PrintDocument PrintDocument { get; set; }

        /// <summary>Takes the paper of the document (size, orientation, hard margins) and the Margins into MarginBounds.</summary>
        public void SetMarginBounds(PrintDocument document)
        {
            PrintDocument = document;
            PageSettings page = document.DefaultPageSettings;
            float width, height, hardX, hardY;
            try
            {
                width = page.PaperSize.Width * MmPerHundredthInch;
                height = page.PaperSize.Height * MmPerHundredthInch;
                hardX = page.HardMarginX * MmPerHundredthInch;
                hardY = page.HardMarginY * MmPerHundredthInch;
            }
            catch (InvalidPrinterException)
            {
                // No printer: the bounds stay as they are (A4 by default).
                return;
            }
            if (page.Landscape)
            {
                float t = width; width = height; height = t;
                t = hardX; hardX = hardY; hardY = t;
            }
            MarginBounds = new RectangleF(Margins.Left - hardX, Margins.Top - hardY,
                width - Margins.Left - Margins.Right, height - Margins.Top - Margins.Bottom);
        }

        /// <summary>Sets the Margins as the document's default margins, then takes the MarginBounds.</summary>
        public void SetDefaultMarginBounds(ref PrintDocument document)
        {
            document.DefaultPageSettings.Margins = new Margins(
                ToHundredthInch(Margins.Left), ToHundredthInch(Margins.Right), ToHundredthInch(Margins.Top), ToHundredthInch(Margins.Bottom));
            SetMarginBounds(document);
        }

        private static int ToHundredthInch(int mm)
        {
            return (int)Math.Round(mm / MmPerHundredthInch);
        }
    }
}
