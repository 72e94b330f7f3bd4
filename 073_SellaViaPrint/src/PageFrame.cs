using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using SellaVia.Data;

namespace SellaVia
{
    /// <summary>
    /// The frame and row layout of a printed report, in millimetres. A subject lays out all its rows
    /// from row 1 on every page; rows run on from page to page, and only the rows of the page being
    /// printed (Page) are drawn. Draw starts each page: it draws the frame and restarts the rows.
    /// </summary>
    public class PageFrame
    {
        private readonly FString m_fstring = new FString();
        private float m_x;

        public Print_PHYSICAL Printer { get; private set; }

        public Font Font { get; set; } = new Font("Arial", 9);

        /// <summary>The area the rows use: the margin bounds without the header and footer bands.</summary>
        public RectangleF ClientBound { get; set; }

        /// <summary>Height of a row, fixed by the font given to Init.</summary>
        public float HeightRow { get; private set; } = 5;

        /// <summary>The current row, counted from 1 over all pages; fractions are allowed.</summary>
        public float Row { get; set; } = 1;

        /// <summary>The page being printed.</summary>
        public int Page { get; set; } = 1;

        public IStructureProject Data_Project { get; set; }

        public DateTime Date { get; set; } = DateTime.Today;

        public string AddInfo { get; set; } = string.Empty;

        /// <summary>The address printed in the footer.</summary>
        public string TextDALNONO_LANLADEX { get; set; } = string.Empty;

        public Bitmap LogoBitmap { get; set; }

        /// <summary>Draws the logo in grey.</summary>
        public bool ColorBlackWhite { get; set; }

        public bool WaterMarkVisible { get; set; }

        public string WaterMarkText { get; set; } = string.Empty;

        /// <summary>Where the next output of the current row starts; Y is the row's top.</summary>
        public PointF Current => new PointF(m_x, RowTop(Row));

        /// <summary>The row of the current page the current row is (1 = first).</summary>
        public int RowOfPage => (int)Math.Floor(RowOffset(Row)) + 1;

        public void Init(Print_PHYSICAL printer)
        {
            Init(printer, Font);
        }

        /// <summary>Takes the printer's margin bounds and the font, and starts at row 1.</summary>
        public void Init(Print_PHYSICAL printer, Font font)
        {
            Printer = printer;
            Font = font;
            HeightRow = (float)Math.Round(font.SizeInPoints * 25.4f / 72f * 1.6f, 2);
            RectangleF mb = printer.MarginBounds;
            ClientBound = new RectangleF(mb.X + 2, mb.Y + 2 * HeightRow + 2, mb.Width - 4, mb.Height - 3 * HeightRow - 4);
            Restart();
        }

        public int PageOfRow(float row)
        {
            return (int)Math.Floor((row - 1) / RowsPerPage) + 1;
        }

        /// <summary>Whole rows left on the page below the current row.</summary>
        public float RowDistanceToPageEnd()
        {
            return RowsPerPage - RowOfPage;
        }

        public void NewPage()
        {
            Row = PageOfRow(Row) * RowsPerPage + 1;
            m_x = ClientBound.Left;
        }

        /// <summary>Moves the current row to the given height of the current page.</summary>
        public void SetRowAtCurrentY(float y)
        {
            Row = (PageOfRow(Row) - 1) * RowsPerPage + (y - ClientBound.Top) / HeightRow + 1;
            m_x = ClientBound.Left;
        }

        /// <summary>Goes to the next row; false goes half a row down.</summary>
        public void OutTextRow(bool fullRow = true)
        {
            Row += fullRow ? 1 : 0.5f;
            m_x = ClientBound.Left;
        }

        /// <summary>Plain text at the row's start, then the next row.</summary>
        public virtual void OutTextRow(Graphics g, string text)
        {
            FitRow();
            if (OnPage(Row))
                g.DrawString(text, Font, Brushes.Black, ClientBound.Left, RowTop(Row));
            OutTextRow();
        }

        /// <summary>Plain text from where the row stands; crlf then goes to the next row.</summary>
        public virtual void OutTextRow(Graphics g, string text, bool crlf)
        {
            FitRow();
            if (OnPage(Row))
                g.DrawString(text, Font, Brushes.Black, m_x, RowTop(Row));
            m_x += g.MeasureString(text, Font).Width;
            if (crlf)
                OutTextRow();
        }

        /// <summary>Plain text at x on the given row (an append to a row begun without crlf), then the row after it.</summary>
        public virtual void OutTextRow(Graphics g, float x, float row, string text)
        {
            if (OnPage(row))
                g.DrawString(text, Font, Brushes.Black, x, RowTop(row));
            Row = row;
            OutTextRow();
        }

        /// <summary>Marked-up text (see FString) from where the row stands; crlf then goes to the next row.</summary>
        public virtual void OutTextRowf(Graphics g, string text, bool crlf = true)
        {
            FitRow();
            m_x = m_fstring.Render(text, g, Font, Brushes.Black, m_x, RowTop(Row), ClientBound.Left, OnPage(Row));
            if (crlf)
                OutTextRow();
        }

        /// <summary>Marked-up text at x on the given row (an append to a row begun without crlf), then the row after it.</summary>
        public virtual void OutTextRowf(Graphics g, float x, float row, string text)
        {
            m_fstring.Render(text, g, Font, Brushes.Black, x, RowTop(row), ClientBound.Left, OnPage(row));
            Row = row;
            OutTextRow();
        }

        /// <summary>Marked-up text broken into rows at word ends to fit the client width; each row is put into format.</summary>
        public void OutTextMultiRowf(Graphics g, string text, string format = "{0}", bool crlf = true)
        {
            string[] words = (text ?? string.Empty).Split(' ');
            string line = string.Empty;
            foreach (string word in words)
            {
                string longer = line.Length == 0 ? word : line + " " + word;
                if (line.Length > 0 && ClientBound.Left + m_fstring.Width(string.Format(format, longer), g, Font) > ClientBound.Right)
                {
                    OutTextRowf(g, string.Format(format, line));
                    line = word;
                }
                else
                {
                    line = longer;
                }
            }
            OutTextRowf(g, string.Format(format, line), crlf);
        }

        /// <summary>A thin line across the client width at the top of the current row.</summary>
        public void LineRow(Graphics g)
        {
            LineRow(g, 0.25f, DashStyle.Solid, Color.Black);
        }

        public void LineRow(Graphics g, float width, DashStyle style, Color color)
        {
            if (OnPage(Row))
                using (var pen = new Pen(color, width) { DashStyle = style })
                    g.DrawLine(pen, ClientBound.Left, RowTop(Row), ClientBound.Right, RowTop(Row));
        }

        /// <summary>A line from x (measured from the client's left) over the given length.</summary>
        public void LineRow(Graphics g, float x, float length)
        {
            if (OnPage(Row))
                using (var pen = new Pen(Color.Black, 0.25f))
                    g.DrawLine(pen, ClientBound.Left + x, RowTop(Row), ClientBound.Left + x + length, RowTop(Row));
        }

        /// <summary>A line across the whole margin width at the top of the current row.</summary>
        public void LineRowPage(Graphics g)
        {
            if (OnPage(Row))
                using (var pen = new Pen(Color.Black, 0.25f))
                    g.DrawLine(pen, Printer.MarginBounds.Left, RowTop(Row), Printer.MarginBounds.Right, RowTop(Row));
        }

        /// <summary>The image in the bounds if the current row is on the page; moveRow then goes below it.</summary>
        public void DrawImage(Graphics g, Image image, RectangleF bounds, bool moveRow)
        {
            if (OnPage(Row))
                DrawImage(g, image, bounds);
            if (moveRow)
                SetRowAtCurrentY(bounds.Bottom);
        }

        /// <summary>
        /// Starts a page: sets the Graphics to millimetres, draws the frame with logo, project,
        /// object text, date, side notation (or page number), address and AddInfo, and restarts at row 1.
        /// </summary>
        public void Draw(Graphics g, string sideText, string objectText)
        {
            g.PageUnit = GraphicsUnit.Millimeter;
            g.PageScale = 1;
            RectangleF mb = Printer.MarginBounds;
            float top = mb.Top + 1;
            using (var pen = new Pen(Color.Black, 0.25f))
            {
                g.DrawRectangle(pen, mb.X, mb.Y, mb.Width, mb.Height);
                g.DrawLine(pen, mb.Left, mb.Top + 2 * HeightRow + 1, mb.Right, mb.Top + 2 * HeightRow + 1);
                g.DrawLine(pen, mb.Left, mb.Bottom - HeightRow - 1, mb.Right, mb.Bottom - HeightRow - 1);
            }
            float textLeft = mb.Left + 2;
            if (LogoBitmap != null)
            {
                float h = 2 * HeightRow - 1;
                float w = h * LogoBitmap.Width / LogoBitmap.Height;
                DrawImage(g, LogoBitmap, new RectangleF(mb.Left + 1, top, w, h));
                textLeft += w + 1;
            }
            using (var bold = new Font(Font, FontStyle.Bold))
                g.DrawString(Data_Project?.Text ?? string.Empty, bold, Brushes.Black, textLeft, top);
            g.DrawString(objectText ?? string.Empty, Font, Brushes.Black, textLeft, top + HeightRow);
            string page = string.IsNullOrEmpty(sideText) ? Page.ToString() : sideText;
            RightText(g, Date.ToShortDateString(), mb.Right - 2, top);
            RightText(g, page, mb.Right - 2, top + HeightRow);
            g.DrawString(TextDALNONO_LANLADEX ?? string.Empty, Font, Brushes.Black, mb.Left + 2, mb.Bottom - HeightRow);
            RightText(g, AddInfo ?? string.Empty, mb.Right - 2, mb.Bottom - HeightRow);
            Restart();
        }

        /// <summary>The watermark text large and diagonal across the page, when visible.</summary>
        public void OutTextWatermark(Graphics g)
        {
            if (!WaterMarkVisible || string.IsNullOrEmpty(WaterMarkText))
                return;
            RectangleF mb = Printer.MarginBounds;
            GraphicsState state = g.Save();
            using (var font = new Font(Font.FontFamily, 48, FontStyle.Bold))
            using (var brush = new SolidBrush(Color.FromArgb(60, Color.Gray)))
            {
                SizeF size = g.MeasureString(WaterMarkText, font);
                g.TranslateTransform(mb.Left + mb.Width / 2, mb.Top + mb.Height / 2);
                g.RotateTransform(-(float)(Math.Atan2(mb.Height, mb.Width) * 180 / Math.PI));
                g.DrawString(WaterMarkText, font, brush, -size.Width / 2, -size.Height / 2);
            }
            g.Restore(state);
        }

        private int RowsPerPage => Math.Max(1, (int)Math.Floor(ClientBound.Height / HeightRow));

        private float RowOffset(float row)
        {
            return (row - 1) - (PageOfRow(row) - 1) * RowsPerPage;
        }

        private float RowTop(float row)
        {
            return ClientBound.Top + RowOffset(row) * HeightRow;
        }

        private bool OnPage(float row)
        {
            return PageOfRow(row) == Page;
        }

        /// <summary>A row that would reach past the page's last row starts the next page.</summary>
        private void FitRow()
        {
            if (RowOffset(Row) > RowsPerPage - 1)
                NewPage();
        }

        private void Restart()
        {
            Row = 1;
            m_x = ClientBound.Left;
        }

        private void RightText(Graphics g, string text, float right, float y)
        {
            g.DrawString(text, Font, Brushes.Black, right - g.MeasureString(text, Font).Width, y);
        }

        private void DrawImage(Graphics g, Image image, RectangleF bounds)
        {
            if (!ColorBlackWhite)
            {
                g.DrawImage(image, bounds);
                return;
            }
            var matrix = new ColorMatrix(new[]
            {
                new[] { 0.3f, 0.3f, 0.3f, 0, 0 }, new[] { 0.59f, 0.59f, 0.59f, 0, 0 }, new[] { 0.11f, 0.11f, 0.11f, 0, 0 },
                new float[] { 0, 0, 0, 1, 0 }, new float[] { 0, 0, 0, 0, 1 }
            });
            using (var attributes = new ImageAttributes())
            {
                attributes.SetColorMatrix(matrix);
                g.DrawImage(image, Rectangle.Round(bounds), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
            }
        }
    }
}
