/*
 * A menu item whose header and click command are fixed at construction. Header is redeclared as
 * internal so that code in this assembly can read and set it through this type.
 */
using SellaVia.Common;

namespace SOLRITO.Windows.Docking.Controls
{
    internal sealed class SimpleMenuItem : AbstractMenuItem
    {
        public SimpleMenuItem(string header, ICommand clickCommand)
        {
            Header = header;
            ClickCommand = clickCommand;
        }

        internal new string Header 
        {
            get { return base.Header; }
            set { base.Header = value; }
        }
    }
}
