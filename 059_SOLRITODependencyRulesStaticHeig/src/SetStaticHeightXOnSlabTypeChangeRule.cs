/*
 * For the listed design codes, when the slab is a bottom plate or single foundation, this rule
 * forces the static height dm to 455 mm and keeps the previous value in m_orginalDm. Changing to
 * another slab type or design code writes the kept value back, and editing dm by hand discards it.
 * The provider's IsVisible flag doubles as the marker that a value is kept.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;

namespace SOLRITO.DependencyRules.StaticHeight
{
	[DependencyRuleMeta("Common.DesignCode", "Slab.SlabType", "Slab.dm")]
	internal class SetStaticHeightXOnSlabTypeChangeRule : AbstractDependencyRule
	{
		[Import]
		public SetStaticHeightXOnSlabTypeChangeMessageProvider MessageProvider { get; protected set; }

		public override bool CanExecute(PropertyChangedEventArgs parameter)
		{
			switch (PositionProvider.Position.Common.DesignCode)
			{
				case "SIA 262:2013":
				case "SIA 262:2013 03":
				case "ETA":
				case "ETAD":
				case "ETAA":
				case "ETANOR":
				case "ETASWE":
				case "ETAFR":
				case "ETAIT":
				case "ETANL":
				case "ETAPL":
				case "ETAES":
					// && binds tighter than ||, so a dm change passes only while the note is
					// visible, but slab type and design code changes always pass.
					return MessageProvider.IsVisible && string.Equals(parameter.PropertyName, "Slab.dm")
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
				case "ETA":
				case "ETAD":
				case "ETAA":
				case "ETANOR":
				case "ETASWE":
				case "ETAFR":
				case "ETAIT":
				case "ETANL":
				case "ETAPL":
				case "ETAES":
					switch (parameter.PropertyName)
					{
						case "Common.DesignCode" or "Slab.SlabType":
							var dm = PositionProvider.Position.Geometry.Slab.dm.Value(Linear.mm);
							switch (PositionProvider.Position.Geometry.Slab.SlabType)
							{
								case SlabTyp.BottomPlate or SlabTyp.SingleFoundation:
									// Example: with dm at 400 mm and the type switched to
									// BottomPlate, 400 is stored, 455 is written and the note
									// shows. Switching back restores 400. A dm of exactly 455
									// stores nothing.
									if (dm != 455.0)
									{
										m_orginalDm = dm;
										PositionProvider.Position.Geometry.Slab.dm.Value(Linear.mm, 455.0);
									}
									break;
								default:
									if (MessageProvider.IsVisible)
									{
										PositionProvider.Position.Geometry.Slab.dm.Value(Linear.mm, m_orginalDm);
										m_orginalDm = double.NaN;
									}
									break;
							}
							break;
						case "Slab.dm":
							if (MessageProvider.IsVisible)
							{
								// A hand edit keeps the user's value, and clearing the stored one
								// stops a later restore from overwriting it.
								m_orginalDm = double.NaN;
							}
							break;
					}
					break;
				default:
					if (MessageProvider.IsVisible)
					{
						PositionProvider.Position.Geometry.Slab.dm.Value(Linear.mm, m_orginalDm);
						m_orginalDm = double.NaN;
					}
					break;
			}
			// Runs after the switch so that visibility tracks whether a value is still stored,
			// which is what the restore branches rely on.
			MessageProvider.IsVisible = !double.IsNaN(m_orginalDm);
		}

		protected override void OnPositionProviderChanged(object? sender, PropertyChangedEventArgs e)
		{
			// Drops a value saved for the previous position so that it is never written into the
			// new one.
			m_orginalDm = double.NaN;
			MessageProvider.IsVisible = false;
		}

		private double m_orginalDm = double.NaN;
	}
}
