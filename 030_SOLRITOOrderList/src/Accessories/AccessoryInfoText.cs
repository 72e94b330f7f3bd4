/*
 * Wraps a text string, set only by the constructor and returned unchanged by Text.
 */
using SOLRITO.Contracts;

namespace SOLRITO.OrderList.Accessories
{
    internal class AccessoryInfoText : IAccessoryInfoText, IAccessory
    {
        private string text; public AccessoryInfoText(string text) { this.text = text; }

        public string Text => text;
    }
}
