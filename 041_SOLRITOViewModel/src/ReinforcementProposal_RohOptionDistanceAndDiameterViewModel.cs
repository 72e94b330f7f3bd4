/*
 * Builds the reinforcement-proposal text and the warning flag for a slab whose ratio source is a
 * bar spacing-and-diameter input. For any other source it gives empty text and no warning.
 * getRatioDiameterLines writes a heading and one millimetre line per direction. IsWarningNecessary
 * adds a minimum-spacing check to the inherited warning.
 */
using System;
using System.Text;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    internal class ReinforcementProposal_RohOptionDistanceAndDiameterViewModel : ReinforcementProposalViewModel
    {
        public ReinforcementProposal_RohOptionDistanceAndDiameterViewModel()
        {
        }

        protected override string getRatioDiameterLines()
        {
            if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance == false) { return string.Empty; }

            StringBuilder sb = new StringBuilder();
            sb.AppendLine(Ressource.MaterialRessource.TwoLayerArrangement);
            // Values are printed in millimetres; e.g. diameter 10 and spacing 150 give a line like
            // "Ø10  sy = 150" followed by the mm symbol.
            sb.AppendLine($"Ø{barDistance.get_DiameterX(Linear.mm)}  sy = {barDistance.get_BarDistanceX(Linear.mm)} {Linear.mm.Symbol}");
            sb.AppendLine($"Ø{barDistance.get_DiameterY(Linear.mm)}  sx = {barDistance.get_BarDistanceY(Linear.mm)} {Linear.mm.Symbol}");
            return sb.ToString();
        }

        protected override bool IsWarningNecessary()
        {
            if (Position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter barDistance == false) { return false; }

            // The smaller of the two spacings decides, and the limit sits just under 120 mm:
            // exactly 120 passes, while 119.99 in either direction warns.
            bool isBarDistanceTooSmall = Math.Min(barDistance.get_BarDistanceX(Linear.mm), barDistance.get_BarDistanceY(Linear.mm)) < 119.999;
            // Warning applies only to HDB-Z elements; for any other arrangement it is false even if the
            // base check or spacing would warn.
            return Position.Arrangement.Art == EnumDictionary.HDBArt.HDBZ && (base.IsWarningNecessary() || isBarDistanceTooSmall);
        }
    }
}
