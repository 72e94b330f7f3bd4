/*
 * Checks PageFrame, which lays rows of text out over printed pages, and FString, which measures
 * text that contains markup tags. The frame is set up from default printer metrics and a 9 pt
 * font. It measures on a small bitmap's Graphics in millimetres, so no printer is needed. The
 * tests follow the row counter, the page number and the current point as rows, tabs, line breaks
 * and page breaks are written.
 */
using System.Drawing;
using SellaVia;
using Xunit;

namespace SellaVia.Tests
{
    public class PageFrameTests
    {
        private static PageFrame NewFrame(out Graphics g)
        {
            // Without SetMarginBounds the printer keeps A4 less the default margins.
            var frame = new PageFrame();
            frame.Init(new Print_PHYSICAL(), new Font("Arial", 9));
            // The bitmap only supplies a Graphics for measuring text; nothing is read back from
            // it.
            g = Graphics.FromImage(new Bitmap(10, 10));
            g.PageUnit = GraphicsUnit.Millimeter;
            return frame;
        }

        [Fact]
        public void RowsRunOnFromPageToPage()
        {
            PageFrame frame = NewFrame(out Graphics g);
            // The rows left to the page end, plus one for the current row, fill page 1 exactly, so
            // the next row is the first of page 2.
            int perPage = (int)(frame.RowDistanceToPageEnd() + 1);
            Assert.Equal(1, frame.RowOfPage);
            for (int i = 0; i < perPage; i++)
                frame.OutTextRowf(g, "Row");
            Assert.Equal(2, frame.PageOfRow(frame.Row));
            Assert.Equal(1, frame.RowOfPage);
            // A new page starts at the top of the client area.
            Assert.Equal(frame.ClientBound.Top, frame.Current.Y);

            frame.OutTextRow(false);
            // NewPage moves straight on to page 3.
            frame.NewPage();
            Assert.Equal(3, frame.PageOfRow(frame.Row));
            // Two row heights below the top gives row 3 of the page, since rows count from 1.
            frame.SetRowAtCurrentY(frame.ClientBound.Top + 2 * frame.HeightRow);
            Assert.Equal(3, frame.RowOfPage);
            Assert.Equal(3, frame.PageOfRow(frame.Row));
        }

        [Fact]
        public void TextWithoutCrlfStaysOnTheRowAndTabsCountFromTheClientLeft()
        {
            PageFrame frame = NewFrame(out Graphics g);
            // false leaves the row open; the tab puts x at 40 from the client left, and "b" adds
            // its width on top.
            frame.OutTextRowf(g, "a</TAB/40/>b", false);
            float x = frame.Current.X;
            Assert.True(x > frame.ClientBound.Left + 40);
            // The default ends the row, so the counter reaches 2 and x returns to the client left.
            frame.OutTextRowf(g, "c");
            Assert.Equal(2f, frame.Row);
            Assert.Equal(frame.ClientBound.Left, frame.Current.X);
        }

        [Fact]
        public void LongTextIsBrokenIntoRowsOfTheClientWidth()
        {
            PageFrame frame = NewFrame(out Graphics g);
            var fs = new FString();
            string word = "Durchstanzbewehrung";
            // The count of "word " widths that fit the client width; 3 × perRow words then need at
            // least three rows.
            int perRow = (int)(frame.ClientBound.Width / fs.Width(word + " ", g, frame.Font));
            frame.OutTextMultiRowf(g, string.Join(" ", System.Linq.Enumerable.Repeat(word, 3 * perRow)), "</BOLD/{0}/>", false);
            Assert.True(frame.Row >= 3);
            // With false the last row stays open, so x ends after its text instead of back at the
            // left.
            Assert.True(frame.Current.X > frame.ClientBound.Left);
        }

        [Fact]
        public void MarkupIsMeasuredAsItIsDrawn()
        {
            var fs = new FString();
            Graphics g = Graphics.FromImage(new Bitmap(10, 10));
            var font = new Font("Arial", 9);
            // The sym tag draws b as β, so both widths match to 3 decimals.
            Assert.Equal(fs.Width("β", g, font), fs.Width("</sym/b/>", g, font), 3);
            // BOT draws its text smaller, so V with subscript Ed is narrower than plain VEd.
            Assert.True(fs.Width("V</BOT/Ed/>", g, font) < fs.Width("VEd", g, font));
            Assert.Equal(fs.Width("a b", g, font), fs.Width("</unl/a/> </u/b/>", g, font), 2);
            Assert.True(fs.Width("</BOLD/ab/>", g, font) > fs.Width("ab", g, font));
            // A TAB with a bracketed number adds exactly that width.
            Assert.Equal(30f, fs.Width("</TAB[30]/>", g, font));
            // Nested tags: the inner tag ends the outer one's content only at its own "/>".
            Assert.True(fs.Width("</BOLD/x</BOT/i/>/>", g, font) > fs.Width("x</t/i/>", g, font));
            // Bold here covers only x, so the result is narrower than a bold xi.
            Assert.True(fs.Width("</BOLD/x</BOT/i/>/>", g, font) < fs.Width("</BOLD/xi/>", g, font));
        }
    }
}
