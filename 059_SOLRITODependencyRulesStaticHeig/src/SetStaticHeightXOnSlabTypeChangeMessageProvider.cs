/*
 * Supplies the note shown while the static height dm is held at 455 mm; the X slab type rule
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
	internal class SetStaticHeightXOnSlabTypeChangeMessageProvider : AbstractValidationMessageProvider
	{
		public override IValidationMessage Message
		{
			get
			{
				// A new message is built on every read, tied to Slab.dm and to the same 455 mm
				// that the rule writes.
				return new ValidationMessage()
				{
					ID = 1003,
					Text = string.Format(Resources.StaticHeightSetFormat, "455 mm"),
					Type = EValidationType.Note,
					PropertyName = "Slab.dm",
					DepencyProperty = string.Empty,
				};
			}
		}
	}
}
