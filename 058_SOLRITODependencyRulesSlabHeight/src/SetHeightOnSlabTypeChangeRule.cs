/*
 * Forces the slab height to 500 mm when a slab becomes a bottom plate or single foundation under
 * the listed design codes, and restores the earlier height when the type or code moves away. One
 * field holds that earlier height. The imported message provider's visibility mirrors whether a
 * height is held, and CanExecute uses that visibility to decide when Execute runs.
 */
using System;
using System.ComponentModel;
using CollCom = System.ComponentModel.Composition;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using HF = SellaVia.Measurement;

namespace SOLRITO.DependencyRules.SlabHeight
{
    [DependencyRuleMeta("Common.DesignCode", "Slab.SlabType", "Slab.h")]
    internal class SetHeightOnSlabTypeChangeRule : AbstractDependencyRule
    {
        /// <summary>
        /// NaN means no height is held; any other value is the height in mm to restore.
        /// </summary>
        private double m_orginalH = double.NaN;

        public SetHeightOnSlabTypeChangeRule()
        {
        }

        [CollCom.Import]
        public SetHeightOnSlabTypeChangeMessageProvider MessageProvider { get; protected set; }


        /// <summary>
        /// Under the listed codes the rule runs on a type or code change, and on a height edit only
        /// while the warning shows. Under any other code it runs on any change only while the
        /// warning shows, so a held height can be restored.
        /// </summary>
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
                    return (MessageProvider.IsVisible &&
                            string.Equals(parameter.PropertyName, "Slab.h")) ||
                           string.Equals(parameter.PropertyName, "Slab.SlabType") ||
                           string.Equals(parameter.PropertyName, "Common.DesignCode");

                default:
                    return MessageProvider.IsVisible;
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
                        case "Common.DesignCode":
                        case "Slab.SlabType":
                            var h = PositionProvider.Position.Geometry.Slab.h.get_Value(HF.Linear.mm);
                            switch (PositionProvider.Position.Geometry.Slab.SlabType)
                            {
                                case EnumDictionary.SlabTyp.BottomPlate:
                                case EnumDictionary.SlabTyp.SingleFoundation:
                                    // If the height is already 500 mm nothing is stored, so a slab
                                    // at 500 gets no warning. Moving between the two foundation
                                    // types also lands here and keeps the height held from before.
                                    if (Math.Abs(h - 500) < double.Epsilon) break;
                                    // Example: a slab at 320 mm made a ground slab stores 320, and 320
                                    // comes back when the type changes back.
                                    m_orginalH = h;
                                    PositionProvider.Position.Geometry.Slab.h.set_Value(HF.Linear.mm, 500);
                                    break;

                                default:
                                    // A hidden warning means no height is held, so there is
                                    // nothing to restore.
                                    if (!MessageProvider.IsVisible) break;
                                    PositionProvider.Position.Geometry.Slab.h.set_Value(HF.Linear.mm, m_orginalH);
                                    m_orginalH = double.NaN;
                                    break;
                            }
                            break;

                        case "Slab.h":
                            // A manual edit while the warning shows keeps the user's height and
                            // drops the held one, which hides the warning below.
                            if (!MessageProvider.IsVisible) break;
                            m_orginalH = double.NaN;
                            break;

                        default:
                            break;
                    }

                    break;
                default:
                    // Switching to a code outside the list restores the held height.
                    if (MessageProvider.IsVisible)
                    {
                        PositionProvider.Position.Geometry.Slab.h.set_Value(HF.Linear.mm, m_orginalH);
                        m_orginalH = double.NaN;
                    }

                    break;
            }

            // Ties the warning to the held height: it shows exactly when a value waits to be
            // restored.
            MessageProvider.IsVisible = !double.IsNaN(m_orginalH);
        }

        /// <summary>
        /// A new position discards the held height and hides the warning, so a height held for the
        /// old position is not restored into the new one.
        /// </summary>
        protected override void OnPositionProviderChanged(object sender, PropertyChangedEventArgs e)
        {
            m_orginalH = double.NaN;
            MessageProvider.IsVisible = false;
        }
    }
}
