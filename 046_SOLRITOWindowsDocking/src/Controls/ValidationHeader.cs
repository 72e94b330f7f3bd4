/*
 * Pairs a header text with an icon string. ToString returns only the text, so anything that shows
 * the object as a string displays the text.
 */
namespace SOLRITO.Windows.Docking.Controls
{
    internal class ValidationHeader
    {
        public ValidationHeader()
        {

        }

        public ValidationHeader(string text, string icon)
        {
            Text = text;
            Icon = icon;
        }

        public string Text { get; set; }
        public string Icon { get; set; }

        public override string ToString()
        {
            return Text;
        }
    }
}
