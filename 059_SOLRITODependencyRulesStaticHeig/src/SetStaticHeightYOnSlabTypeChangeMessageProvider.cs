/*
 * Supplies the note shown while the static height DmY is held at 435 mm; the Y slab type rule
 * imports this provider and switches its IsVisible flag.
 */
using System;
using System.ComponentModel.Composition;
using SOLRITO.Contracts;
using SOLRITO.DependencyRules.StaticHeight.Properties;
using SOLRITO.Project;

namespace SOLRITO.DependencyRules.StaticHeight
{
	[Export]
	[Export("ExtensionPoints.DependencyRules.MessageProviders", typeof(IValidationMessageProvider))]
	internal class SetStaticHeightYOnSlabTypeChangeMessageProvider : AbstractValidationMessageProvider
	{
		public override IValidationMessage Message
		{
			get
			{
				// A new message is built on every read, tied to Slab.DmY and to the same 435 mm
				// that the rule writes.
				return new ValidationMessage()
				{
					ID = 1004,
					Text = string.Format(Resources.StaticHeightSetFormat, "435 mm"),
					Type = EValidationType.Note,
					PropertyName = "Slab.DmY",
					DepencyProperty = string.Empty,
				};
			}
		}
	}
}
