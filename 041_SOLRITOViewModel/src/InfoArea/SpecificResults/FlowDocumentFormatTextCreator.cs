using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Documents;
using System.Windows.Markup;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    /// <summary>
    /// Klasse die ein FlowDocument erstellen kann die es erlaubt Text entweder im Xaml format oder
    /// mit direktem Aufruf der Windows Bibliotheken zu erstellen
    /// </summary>
    class FlowDocumentFormatTextCreator
    {
        /// <summary>
        /// För unicode coded characters see:
        /// http://www.fileformat.info/info/unicode/category/So/list.htm
        /// http://www.charbase.com/block/greek-and-coptic
        /// </summary>
        private static class SymbolCodes
        {
            /// <summary>
            /// These are XML entities that only resolve when the built text is parsed as XAML.
            /// </summary>
            public static string aplha = "&#945;";
            public static string beta = "&#946;";
            /// <summary>
            /// This value begins with a whitespace character before the entity, and that character
            /// is emitted as part of the text.
            /// </summary>
            public static string gamma = "	&#947;";
            public static string delta = "&#948;";
            public static string epsilon = "&#949;";

            public static string GreaterThan = "&gt;";
            public static string LessThan = "&lt;";
            /// <summary>
            /// Despite the name, this value escapes the double quote character.
            /// </summary>
            public static string Backslash = "&quot;";
            public static string And = "&amp;";
            public static string Bullet = "&#8226;";
        }
        #region Fields
        /// <summary>
        /// Holds the accumulated XAML markup; InitFlowDocument clears it, so a single instance can
        /// be reused.
        /// </summary>
        StringBuilder sb = new StringBuilder();
        string defaultColor = "Black";
        #endregion

        #region Constructors And Intializers
        /// <summary>
        /// Initializes a new instance of the <see cref="FlowDocumentFormatTextCreator"/> class.
        /// </summary>
        public FlowDocumentFormatTextCreator()
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FlowDocumentFormatTextCreator"/> class.
        /// </summary>
        /// <param name="defaultColor">The default color.</param>
        public FlowDocumentFormatTextCreator(string defaultColor)
            : this()
        {
            this.defaultColor = defaultColor;
        }

        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the default color.
        /// </summary>
        /// <value>The default color.</value>
        public string DefaultColor
        {
            get { return defaultColor; }
            set { defaultColor = value; }
        }
        /// <summary>
        /// Gets the flow document.
        /// </summary>
        /// <value>The flow document.</value>
        public FlowDocument FlowDocument
        {
            // Each read parses the markup again and returns a new document; malformed markup gives
            // null instead of an exception.
            get
            {
                FlowDocument fd = new FlowDocument();
                try
                {
                    // CRLF pairs written by WriteLine become XAML line breaks before parsing.
                    fd = (FlowDocument)XamlReader.Parse(sb.ToString().Replace("\r\n", "<LineBreak/>"));
                    return fd;
                }
                catch (Exception)
                {
                    //ignore
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the blocks. (Paragraphs)
        /// </summary>
        /// <value>The blocks.</value>
        public Block[] Blocks
        {
            // The parsed blocks are copied into an array so they can be moved into another
            // document; this never returns null.
            get
            {
                FlowDocument fd;
                try
                {
                    fd = FlowDocument;
                    if (fd != null)
                    {
                        if (fd.Blocks == null || fd.Blocks.Count == 0)
                        {
                            return new Block[0];
                        }

                        Block[] blocks = new Block[fd.Blocks.Count];
                        fd.Blocks.CopyTo(blocks, 0);
                        return blocks;
                    }
                }
                catch (Exception)
                {
                    // ignore
                }
                return new Block[0];
            }
        }
        #endregion

        #region Methods and Events



        #region WriteLine
        /// <summary>
        /// Writes a line.
        /// </summary>
        public void WriteLine()
        {
            WriteLine(string.Empty);
        }
        /// <summary>
        /// Writes a line.
        /// </summary>
        /// <param name="text">The text.</param>
        public void WriteLine(string text)
        {
            sb.Append(text);
            sb.Append("\r\n");
        }

        /// <summary>
        /// Writes the specified line.
        /// </summary>
        /// <param name="text">The text.</param>
        public void Write(string text)
        {
            sb.Append(text);
        }
        #endregion

        #region WriteFLine
        /// <summary>
        /// Writes the F line.
        /// </summary>
        public void WriteFLine()
        {
            WriteFLine(string.Empty);
        }

        /// <summary>
        /// Writes a FLine with default values
        /// </summary>
        /// <param name="text">The text.</param>
        public void WriteFLine(string text)
        {
            WriteFLine(text, defaultColor, false);
        }

        /// <summary>
        /// Writes the F line.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="color">The color.</param>
        /// <param name="bold">Whether the text is bold.</param>
        public void WriteFLine(string text, string color, bool bold)
        {
            // The text is inserted raw, so it must already be valid XAML. Reserved characters
            // should go through ReplaceXAMLSigns first.
            sb.Append("<Paragraph>");
            sb.Append(string.Format("<Span Foreground=\"{0}\">", color));
            if (bold)
            {
                sb.Append("<Bold>");
            }
            sb.Append(text);
            if (bold)
            {
                sb.Append("</Bold>");
            }
            sb.Append("</Span>");
            sb.Append("</Paragraph>");
        }
        #endregion

        #region WriteFTextBlock
        /// <summary>
        /// Writes the F text block.
        /// </summary>
        /// <param name="header">The header.</param>
        /// <param name="lines">The lines.</param>
        public void WriteFTextBlock(string header, List<string> lines)
        {
            sb.Append("<Paragraph>");
            sb.Append("<Underline><Bold>");
            sb.Append(header);
            sb.Append("</Bold></Underline>");
            sb.Append("<LineBreak/>");
            if (lines != null)
            {
                foreach (string line in lines)
                {
                    sb.Append(line);
                    sb.Append("<LineBreak/>");
                }
            }
            // remove last line break
            sb.Remove(sb.Length - 12, 12);
            sb.Append("</Paragraph>");
        }

        /// <summary>
        /// Writes the F text block.
        /// </summary>
        /// <param name="header">The header.</param>
        /// <param name="lines">The lines.</param>
        /// <param name="coloredLines">The colored lines.</param>
        /// <param name="color">The color.</param>
        public void WriteFTextBlock(string header, List<string> lines, List<int> coloredLines, string color)
        {
            // xml:space="preserve" keeps spaces in the lines, which the simpler overload does not.
            sb.Append("<Paragraph xml:space=\"preserve\">");
            sb.Append("<Underline><Bold>");
            sb.Append(header);
            sb.Append("</Bold></Underline>");
            sb.Append("<LineBreak/>");
            if (lines != null)
            {
                foreach (string line in lines)
                {
                    // IndexOf gives the first matching line, so duplicate lines share the
                    // colouring of the first occurrence.
                    if (coloredLines.Contains(lines.IndexOf(line)))
                        sb.Append(string.Format("<Span Foreground=\"{0}\"><Bold>", color));
                    sb.Append(line);
                    if (coloredLines.Contains(lines.IndexOf(line)))
                        sb.Append("</Bold></Span>");
                    sb.Append("<LineBreak/>");
                }
            }
            // remove last line break
            sb.Remove(sb.Length - 12, 12);
            sb.Append("</Paragraph>");
        }
        #endregion

        #region InitFlowDocument

        public void InitFlowDocument()
        {
            // Resetting the length drops earlier content, so each document starts from a fresh
            // root element.
            sb.Length = 0;
            sb.Append("<FlowDocument PagePadding=\"10\" xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\"  FontFamily=\"Arial\" FontSize=\"12\">");
        }

        #endregion

        #region ExitFlowDocument

        public void ExitFlowDocument()
        {
            sb.Append("</FlowDocument>");
        }

        #endregion

        public string ReplaceXAMLSigns(string line)
        {
            // "&" is replaced first; otherwise the ampersands in the entities added afterwards
            // would be escaped a second time.
            line = line.Replace("&", SymbolCodes.And);
            line = line.Replace("<", SymbolCodes.LessThan);
            line = line.Replace(">", SymbolCodes.GreaterThan);
            line = line.Replace("\"", SymbolCodes.Backslash);

            return line;
        }

        public string Subscript(string text)
        {
            return string.Format("<Run FontFamily=\"Palatino Linotype\" Typography.Variants=\"Subscript\">{0}</Run>", text);
        }
        public string Superscript(string text)
        {
            return string.Format("<Run FontFamily=\"Palatino Linotype\" Typography.Variants=\"Superscript\">{0}</Run>", text);
        }
        #endregion
    }
}
