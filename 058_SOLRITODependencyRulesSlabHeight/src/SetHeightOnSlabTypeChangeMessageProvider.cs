/*
 * Supplies the warning that the slab height was set to 500 mm, tied to property Slab.h. It is
 * exported under the message-provider contract and as its own type, so the rule can import it
 * directly.
 */
using System.ComponentModel.Composition;
using SOLRITO.Contracts;
using SOLRITO.DependencyRules.SlabHeight.Properties;

namespace SOLRITO.DependencyRules.SlabHeight
{
    [Export]
    [Export("ExtensionPoints.DependencyRules.MessageProviders", typeof(IValidationMessageProvider))]
    internal class SetHeightOnSlabTypeChangeMessageProvider : AbstractValidationMessageProvider
    {
        public override IValidationMessage Message
        {
            get
            {
                return new ValidationMessage
                {
                    ID = 1002,
                    Text = string.Format(Resources.SlabHeightSetFormat, "500 mm"),
                    Type = EValidationType.Warning,
                    PropertyName = "Slab.h",
                    DepencyProperty = string.Empty
                };
            }
        }
    }
}
