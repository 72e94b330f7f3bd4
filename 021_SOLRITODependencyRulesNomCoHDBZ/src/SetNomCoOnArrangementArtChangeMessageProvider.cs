/*
 * Supplies the note shown when the slab cover is raised. It is exported both by its own type, for
 * the rule that imports it, and under the message provider extension point name.
 */
using SOLRITO.Contracts;
using SOLRITO.DependencyRules.NomCoHDBZ.Properties;
using System.ComponentModel.Composition;

namespace SOLRITO.DependencyRules.NomCoHDBZ {
    [Export]
    [Export("ExtensionPoints.DependencyRules.MessageProviders", typeof(IValidationMessageProvider))]
    internal class SetNomCoOnArrangementArtChangeMessageProvider : AbstractValidationMessageProvider {
        public SetNomCoOnArrangementArtChangeMessageProvider() { }

        public override IValidationMessage Message {
            get {
                // Each read builds a new message with ID 1001, tied to Slab.co, with 35 mm
                // formatted into the resource text.
                return new ValidationMessage {
                    ID = 1001,
                    Text = string.Format(Resources.UpperConcreteCoverIncreasedFormat, "35 mm"),
                    Type = EValidationType.Note,
                    PropertyName = "Slab.co",
                    DepencyProperty = string.Empty
                };
            }
        }
    }
}
