using System.Drawing;
using System.Windows.Forms;

namespace SellaVia
{
    /// <summary>A drawn item that the user can point at, highlight, click and edit.</summary>
    public interface IEditable
    {
        bool allowEdit { get; set; }
        bool allowMouseClick { get; set; }
        bool allowHightlighting { get; set; }
        bool allowMouseOver { get; set; }
        string ID { get; set; }
        object Tag { get; set; }
        bool MouseOver(MouseEventArgs e);
        void SetHightLighting(Graphics g, bool hightLighting);
    }
}
