using System.Windows.Controls;

namespace SellaVia.WPF.Controlls
{
    /// <summary>
    /// The text box of the input pages; its help is the tool tip that the page gives it.
    /// </summary>
    public class TextBoxWithHelp : TextBox
    {
    }
}
