/*
 * Works like the dm rule but for DmY at 435 mm, and only under the two SIA 262:2013 codes. For a
 * bottom plate or single foundation it saves DmY and writes 435. For another type or design code
 * it restores the saved value. A hand edit of DmY drops the saved value, and IsVisible is
 * recomputed from m_orginalDm after every Execute.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;

namespace SOLRITO.DependencyRules.StaticHeight
{
	[DependencyRuleMeta("Common.DesignCode", "Slab.SlabType", "Slab.DmY")]
	internal class SetStaticHeightYOnSlabTypeChangeRule : AbstractDependencyRule
	{
		[Import]
		public SetStaticHeightYOnSlabTypeChangeMessageProvider MessageProvider { get; protected set; }

		public override bool CanExecute(PropertyChangedEventArgs parameter)
		{
			switch (PositionProvider.Position.Common.DesignCode)
			{
				case "SIA 262:2013":
				case "SIA 262:2013 03":
					// Operator precedence lets slab type and design code changes always pass, but
					// a DmY change passes only while the note is visible.
					return MessageProvider.IsVisible && string.Equals(parameter.PropertyName, "Slab.DmY")
						|| string.Equals(parameter.PropertyName, "Slab.SlabType")
						|| string.Equals(parameter.PropertyName, "Common.DesignCode");
				default:
					return MessageProvider.IsVisible; /*Execute while visible to clean up flags*/
			}
		}

		public override void Execute(PropertyChangedEventArgs parameter)
		{
			switch (PositionProvider.Position.Common.DesignCode)
			{
				case "SIA 262:2013":
				case "SIA 262:2013 03":
					switch (parameter.PropertyName)
					{
						case "Common.DesignCode" or "Slab.SlabType":
							var dm = PositionProvider.Position.Geometry.Slab.DmY.Value(Linear.mm);
							switch (PositionProvider.Position.Geometry.Slab.SlabType)
							{
								case SlabTyp.BottomPlate or SlabTyp.SingleFoundation:
									// Example: DmY at 500 mm becomes 435 with 500 stored. A later
									// change to another slab type writes 500 back and clears the
									// field.
									if (dm != 435.0)
									{
										m_orginalDm = dm;
										PositionProvider.Position.Geometry.Slab.DmY.Value(Linear.mm, 435.0);
									}
									break;
								default:
									if (MessageProvider.IsVisible)
									{
										PositionProvider.Position.Geometry.Slab.DmY.Value(Linear.mm, m_orginalDm);
										m_orginalDm = double.NaN;
									}
									break;
							}
							break;
						case "Slab.DmY":
							if (MessageProvider.IsVisible)
							{
								m_orginalDm = double.NaN;
							}
							break;
					}
					break;
				default:
					// Leaving both SIA codes restores the saved DmY, so the forced 435 mm never
					// stays under another design code.
					if (MessageProvider.IsVisible)
					{
						PositionProvider.Position.Geometry.Slab.DmY.Value(Linear.mm, m_orginalDm);
						m_orginalDm = double.NaN;
					}
					break;
			}
			// The note stays visible only while a saved value exists, which keeps IsVisible and
			// m_orginalDm in step.
			MessageProvider.IsVisible = !double.IsNaN(m_orginalDm);
		}

		protected override void OnPositionProviderChanged(object? sender, PropertyChangedEventArgs e)
		{
			// Resets both pieces of state when the position changes, so that no value is restored
			// across positions.
			m_orginalDm = double.NaN;
			MessageProvider.IsVisible = false;
		}

		private double m_orginalDm = double.NaN;
	}
}
