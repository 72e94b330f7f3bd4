/*
 * Supplies the note shown when the slab's lower concrete cover is raised. It is a validation
 * message with ID 1001, tied to the Slab.cu property, with 35 mm filled into the resource text.
 */
using System;
using System.ComponentModel.Composition;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.DependencyRules.NomCu
{
  #region Message Provider

  [Export]
  [Export("ExtensionPoints.DependencyRules.MessageProviders", typeof(IValidationMessageProvider))]
  class SetNomCuOnSlabTypeChangeMessageProvider : AbstractValidationMessageProvider
  {
    public SetNomCuOnSlabTypeChangeMessageProvider()
      : base()
    {
    }

    public override IValidationMessage Message
    {
      get
      {
        // Each read of the property builds a new message object, and its 35 mm matches the value
        // the rule writes into cu.
        return new ValidationMessage()
        {
          ID = 1001,
          Text = String.Format(global::SOLRITO.DependencyRules.NomCu.Properties.Resources.LowerConcreteCoverIncreasedFormat, "35 mm"),
          Type = EValidationType.Note,
          PropertyName = "Slab.cu",
          DepencyProperty = String.Empty
        };
      }
    }
  }
  #endregion

}
