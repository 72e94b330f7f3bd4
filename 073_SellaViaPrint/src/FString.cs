/*
 * Parses the report markup into a tree of runs and then either draws or only measures it with
 * GDI+, advancing an x position run by run. Draw and Width share one renderer; for Width drawing
 * is switched off but every run is still measured, so both reach the same end position. Parse
 * splits the text into plain and tagged runs, recursing into the content of style tags, and
 * ContentEnd finds a tag's closing "/>" by counting nested "</". Unknown or unclosed markup is
 * kept as literal text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;

namespace SellaVia
{
    /// <summary>
    /// Draws text with the report markup "&lt;/TAG/content/&gt;" (tags case-insensitive, nestable):
    /// BOT or T subscript, TOP or H superscript, BOLD, ITA or K italic, UNL or U underline,
    /// SYM or SY Symbol-font letters ("b" is beta, "#215" the dot), TAB/n or TAB[n] a tab stop
    /// n units right of the start, SQR/n a root sign of degree n whose bar runs to SQR/E.
    /// </summary>
    public class FString
    {
        /// <summary>
        /// A letter maps by its offset from 'A' or 'a' into these strings, so "b" takes index 1 of
        /// SymbolSmall.
        /// </summary>
        private const string SymbolLetters = "ΑΒΧΔΕΦΓΗΙϑΚΛΜΝΟΠΘΡΣΤΥςΩΞΨΖ";
        private const string SymbolSmall = "αβχδεφγηιϕκλμνοπθρστυϖωξψζ";
        private static readonly StringFormat s_format = CreateFormat();

        /// <summary>Draws the text with its top left at x, y; returns the x where the text ends.</summary>
        public float Draw(string text, Graphics g, Font font, Brush brush, float x, float y)
        {
            return Render(text, g, font, brush, x, y, x, true);
        }

        /// <summary>The width the text takes when drawn.</summary>
        public float Width(string text, Graphics g, Font font)
        {
            return Render(text, g, font, Brushes.Black, 0, 0, 0, false);
        }

        internal float Render(string text, Graphics g, Font font, Brush brush, float x, float y, float tabOrigin, bool draw)
        {
            // One stack serves the whole text and is passed down the recursion, so an SQR/E inside
            // a style tag can close a root opened outside it.
            var roots = new Stack<float>();
            return Render(Parse(text ?? string.Empty), g, font, brush, x, y, tabOrigin, draw, roots);
        }

        private float Render(List<Run> runs, Graphics g, Font font, Brush brush, float x, float y, float tabOrigin, bool draw, Stack<float> roots)
        {
            float height = font.GetHeight(g);
            foreach (Run run in runs)
            {
                switch (run.Tag)
                {
                    case null:
                        x = Text(run.Text, g, font, brush, x, y, draw);
                        break;
                    case "SYM":
                        x = Text(Symbol(run.Text), g, font, brush, x, y, draw);
                        break;
                    case "TAB":
                        float tab;
                        // Tries invariant, then current culture: thousands separators are not
                        // allowed, so "12,5" fails the first and reads as 12.5 under a
                        // comma-decimal culture. Tabs never move left: with origin 20 and TAB/30,
                        // x 35 jumps to 50 while x 60 stays.
                        if (float.TryParse(run.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out tab)
                            || float.TryParse(run.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out tab))
                            x = Math.Max(x, tabOrigin + tab);
                        break;
                    case "SQR":
                        // SQR/E closes the latest open root: the bar runs from the x right after
                        // its sign to the current x at the row top, with a pen one twentieth of
                        // the line height; without an open root nothing happens.
                        if (run.Text.Trim().Equals("E", StringComparison.OrdinalIgnoreCase))
                        {
                            if (roots.Count > 0 && draw)
                                using (var pen = new Pen(brush, height / 20))
                                    g.DrawLine(pen, roots.Pop(), y, x, y);
                            else if (roots.Count > 0)
                                roots.Pop();
                        }
                        else
                        {
                            // A degree other than 2 is drawn first at 0.6 size, raised by a tenth
                            // of the line height; the x after the root sign is then pushed as the
                            // start of the bar.
                            if (run.Text.Trim() != "2")
                                using (var small = new Font(font.FontFamily, font.Size * 0.6f, font.Style, font.Unit))
                                    x = Text(run.Text.Trim(), g, small, brush, x, y - height * 0.1f, draw);
                            x = Text("√", g, font, brush, x, y, draw);
                            roots.Push(x);
                        }
                        break;
                    default:
                        using (Font styled = Styled(font, run.Tag))
                        {
                            // Offsets use the parent font's height and add up when nested:
                            // subscript goes down 0.4 of a line, superscript up 0.15.
                            float dy = run.Tag == "BOT" ? height * 0.4f : run.Tag == "TOP" ? -height * 0.15f : 0;
                            x = Render(run.Children, g, styled, brush, x, y + dy, tabOrigin, draw, roots);
                        }
                        break;
                }
            }
            return x;
        }

        private static float Text(string text, Graphics g, Font font, Brush brush, float x, float y, bool draw)
        {
            if (text.Length == 0)
                return x;
            if (draw)
                g.DrawString(text, font, brush, x, y, s_format);
            return x + g.MeasureString(text, font, PointF.Empty, s_format).Width;
        }

        private static Font Styled(Font font, string tag)
        {
            switch (tag)
            {
                // Styles add to the current ones, so BOLD nested in ITA draws bold italic; every
                // branch returns a new Font, which the caller disposes.
                case "BOLD": return new Font(font, font.Style | FontStyle.Bold);
                case "ITA": return new Font(font, font.Style | FontStyle.Italic);
                case "UNL": return new Font(font, font.Style | FontStyle.Underline);
                case "BOT":
                case "TOP": return new Font(font.FontFamily, font.Size * 0.7f, font.Style, font.Unit);
                default: return new Font(font, font.Style);
            }
        }

        /// <summary>Maps Symbol-font characters ("#215" or letters) to Unicode.</summary>
        private static string Symbol(string text)
        {
            if (text.StartsWith("#"))
            {
                int code;
                // The code after '#' is read as decimal, so "#215" is 0xD7 and gives the dot; a
                // code that does not parse returns the text unchanged.
                if (!int.TryParse(text.Substring(1), out code))
                    return text;
                switch (code)
                {
                    case 0xD7: return "⋅";
                    case 0xB4: return "×";
                    case 0xB3: return "≥";
                    case 0xA3: return "≤";
                    case 0xB1: return "±";
                    // Any other code becomes that character and goes through the letter mapping,
                    // so "#98" is 'b' and gives the same as SYM/b.
                    default: return Symbol(((char)code).ToString());
                }
            }
            return new string(text.Select(c => c >= 'A' && c <= 'Z' ? SymbolLetters[c - 'A'] : c >= 'a' && c <= 'z' ? SymbolSmall[c - 'a'] : c).ToArray());
        }

        private sealed class Run
        {
            public string Tag;
            public string Text;
            public List<Run> Children;
        }

        private static readonly Dictionary<string, string> s_tags = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "BOT", "BOT" }, { "T", "BOT" }, { "TOP", "TOP" }, { "H", "TOP" }, { "BOLD", "BOLD" }, { "ITA", "ITA" }, { "K", "ITA" },
            { "UNL", "UNL" }, { "U", "UNL" }, { "SYM", "SYM" }, { "SY", "SYM" }, { "TAB", "TAB" }, { "SQR", "SQR" }
        };

        /// <summary>Splits the text into plain runs and tags; a tag's content ends at its matching "/&gt;".</summary>
        private static List<Run> Parse(string text)
        {
            var runs = new List<Run>();
            var plain = new StringBuilder();
            int i = 0;
            while (i < text.Length)
            {
                int open = text.IndexOf("</", i, StringComparison.Ordinal);
                if (open < 0)
                {
                    plain.Append(text, i, text.Length - i);
                    break;
                }
                int nameEnd = text.IndexOfAny(new[] { '/', '[' }, open + 2);
                string name = nameEnd < 0 ? null : text.Substring(open + 2, nameEnd - open - 2);
                string tag;
                // An unknown name, or a "</" with no later '/' or '[', is kept as literal "</" and
                // scanning resumes right after it.
                if (name == null || !s_tags.TryGetValue(name, out tag))
                {
                    plain.Append(text, i, open + 2 - i);
                    i = open + 2;
                    continue;
                }
                int start, end, next;
                // Bracket form: the content runs to the next ']' and the tag ends at the following
                // "/>"; any known tag name accepts this form.
                if (text[nameEnd] == '[')
                {
                    // </TAB[n]/>
                    start = nameEnd + 1;
                    end = text.IndexOf(']', start);
                    next = end < 0 ? -1 : text.IndexOf("/>", end, StringComparison.Ordinal);
                    if (next >= 0)
                        next += 2;
                }
                else
                {
                    start = nameEnd + 1;
                    end = ContentEnd(text, start);
                    next = end < 0 ? -1 : end + 2;
                }
                if (end < 0 || next < 0)
                {
                    plain.Append(text, i, text.Length - i);
                    break;
                }
                plain.Append(text, i, open - i);
                if (plain.Length > 0)
                    runs.Add(new Run { Text = plain.ToString() });
                plain.Clear();
                string content = text.Substring(start, end - start);
                // Only style tags get parsed children; TAB, SQR and SYM keep their raw content as
                // text. Example: "x</T/2/>" gives a plain run "x" and a BOT run whose only child
                // is "2".
                runs.Add(new Run { Tag = tag, Text = content, Children = tag == "TAB" || tag == "SQR" || tag == "SYM" ? null : Parse(content) });
                i = next;
            }
            if (plain.Length > 0)
                runs.Add(new Run { Text = plain.ToString() });
            return runs;
        }

        /// <summary>Index of the "/&gt;" closing the tag whose content starts at start, skipping nested tags.</summary>
        private static int ContentEnd(string text, int start)
        {
            int depth = 0;
            // Stops one short of the end so each check can read i + 1. Every "</" opens a level
            // and every "/>" above level 0 closes one; in the content "a</T/1/>b/>" the first "/>"
            // closes T and the second is returned.
            for (int i = start; i < text.Length - 1; i++)
            {
                if (text[i] == '<' && text[i + 1] == '/')
                {
                    depth++;
                    i++;
                }
                else if (text[i] == '/' && text[i + 1] == '>')
                {
                    if (depth == 0)
                        return i;
                    depth--;
                    i++;
                }
            }
            return -1;
        }

        private static StringFormat CreateFormat()
        {
            // GenericTypographic is a shared instance, so it is cloned before its flags change;
            // the added flag lets trailing spaces count, so a run ending in a space advances x
            // past that space.
            var format = (StringFormat)StringFormat.GenericTypographic.Clone();
            format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            return format;
        }
    }
}
