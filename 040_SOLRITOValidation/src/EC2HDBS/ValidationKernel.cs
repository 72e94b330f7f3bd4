/*
 * Extends the SIA262HDBS validation kernel with extra input checks. It limits the anchor diameter
 * by slab height, bounds anchor spacing in two directions (the bound depends on whether the slab
 * is up to 400 mm thick), checks the smaller column side against a multiple of dm, caps the
 * reinforcement ratio, and checks the cot θ range. Each setMessage method either adds an error
 * under a fixed message ID or removes that ID, so running it again after the input changes clears
 * errors that no longer apply. getAllCheckings appends three of these methods to the base list;
 * the anchor methods override base hooks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Math;
using SellaVia.Measurement;
using SOLRITO.Project;
using SOLRITO.Validation.Default;
using SOLRITO.Validation.SIA262HDBS;

namespace SOLRITO.Validation.EC2HDBS
{
    internal class ValidationKernel : SIA262HDBS.ValidationKernel
    {
        /// <summary>
        /// Reports h rounded to two decimals in the main unit and the allowed diameter rounded up
        /// to whole millimetres.
        /// </summary>
        protected override void setMessageAnchorDA()
        {
            if (!checkAnchorDa(out var h, out var maxDa))
            {
                Add(EValidationType.Error, EValidationMessageID.ERR_AnchorDiameter, "HDBS.AnchorConfig.Da", "HDBS.Slab.H", string.Format(Ressource.DepencyRessource.MaxAnchorDiameterForH0Is1, ConvertLinear(Math.Round(h, 2)).Value(MeasurementService.MainLinearUnit), ConvertLinear(MathPlus.RoundUp(maxDa, 0)).Value(Linear.mm), MeasurementService.MainLinearUnit.Symbol, Linear.mm.Symbol));
            }
            else
            {
                Remove(EValidationMessageID.ERR_AnchorDiameter);
            }
        }

        /// <summary>
        /// Returns true when no anchor diameter is set (NaN), so an empty diameter never raises the
        /// error. h and maxDa are returned in millimetres for the message.
        /// </summary>
        protected override bool checkAnchorDa(out double h, out double maxDa)
        {
            h = Position.GeometryS.Slab.H.Value(Linear.mm);
            var num = 0.0;
            maxDa = 0.0;
            if (!double.IsNaN(Position.AnchorConfigS.Da.Value(Linear.mm)))
            {
                // Upper bound from slab height in mm: for example h = 250 gives 4·√25 = 20. The
                // largest listed diameter not exceeding this (with a 0.001 tolerance), 20, becomes
                // maxDa.
                var max_da = 4.0 * Math.Sqrt(h / 10.0);
                // For h below 62.5 mm no listed diameter qualifies, and the maximum falls
                // back to 0.
                maxDa = anchorDaList.Where((int n) => n < max_da + 0.001).DefaultIfEmpty().Max();
                double value = Position.AnchorConfigS.Da.Value(Linear.mm);
                // The lower bound num stays 0, so only non-negative diameters up to maxDa pass.
                return value >= num && value <= maxDa + 0.001;
            }
            return true;
        }

        protected override void setMessageAnchorSx()
        {
            var maxSx = 0.0;
            // The maximum-spacing and minimum-spacing checks share one message ID.
            bool flag = checkAnchorSa1(out maxSx, out var slabThickness);
            if (!flag)
            {
                Add(EValidationType.Error, EValidationMessageID.ERR_AnchorDistance_A1, "HDBS.AnchorConfig.Sa", "HDBS.Slab.H", string.Format(Ressource.DepencyRessource.TheMaximumAnchorDistanceForSlabHeight0Is1, slabThickness, ConvertLinear(maxSx).Value(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit.Symbol));
            }
            else
            {
                Remove(EValidationMessageID.ERR_AnchorDistance_A1);
            }
            // The minimum check runs only when the maximum check passed. Otherwise its Remove
            // would wipe the maximum-spacing error just added.
            if (flag)
            {
                if (!checkAnchorMinSa1())
                {
                    Add(EValidationType.Error, EValidationMessageID.ERR_AnchorDistance_A1, "HDBS.AnchorConfig.Sa", "HDBS.Slab.Da", Ressource.DepencyRessource.TheAnchorDistanceMayNotBeSmallerThan6Da);
                }
                else
                {
                    Remove(EValidationMessageID.ERR_AnchorDistance_A1);
                }
            }
        }

        /// <summary>
        /// Maximum spacing Sa in the first direction. The check applies only when bit 2 of
        /// InputOptions is set; without it the method returns true and the error is cleared.
        /// </summary>
        protected bool checkAnchorSa1(out double maxSx, out string slabThickness)
        {
            maxSx = 0.0;
            slabThickness = "";
            // (x | 2) == x holds exactly when bit 2 is already set in x.
            if ((int)Position.AnchorConfigS.InputOptions == ((int)Position.AnchorConfigS.InputOptions | 2))
            {
                var value = Position.GeometryS.Slab.H.Value(Linear.mm);
                var flag = Position.GeometryS.Slab.H.Value(Linear.mm) <= 400.001;
                // The label text is passed into the error message as the first format argument.
                slabThickness = (flag ? "h <= 40" : "h > 40");
                // For h ≤ 400 mm the limit is 0.8h (h = 300 gives 240). Above that it is min(0.7h,
                // 300), so h = 500 gives min(350, 300) = 300.
                maxSx = (flag ? 0.8 * value : Math.Min(0.7 * value, 300.0));
                return Position.AnchorConfigS.Sa.Value(Linear.mm) <= maxSx + 0.001;
            }
            return true;
        }

        protected bool checkAnchorMinSa1()
        {
            if ((int)Position.AnchorConfigS.InputOptions == ((int)Position.AnchorConfigS.InputOptions | 2))
            {
                // The minimum spacing is 6·Da, for example Da = 12 gives 72 mm. When Da is unset
                // (NaN), 60 mm is used instead.
                var num = double.IsNaN(Position.AnchorConfigS.Da.Value(Linear.mm)) ? 60.0 : (6.0 * Position.AnchorConfigS.Da.Value(Linear.mm));
                return Position.AnchorConfigS.Sa.Value(Linear.mm) >= num - 0.001;
            }
            return true;
        }

        protected override void setMessageAnchorSy()
        {
            var maxSy = 0.0;
            // Same sequence as for Sa: the maximum check first, then the minimum check only if the
            // maximum passed, because both use ERR_AnchorDistance_B.
            bool flag = checkAnchorSb1(out maxSy, out var slabThickness);
            if (!flag)
            {
                Add(EValidationType.Error, EValidationMessageID.ERR_AnchorDistance_B, "HDBS.AnchorConfig.Sb", "HDBS.Slab.H", string.Format(Ressource.DepencyRessource.TheMaximumAnchorDistanceForSlabHeight0Is1, slabThickness, ConvertLinear(maxSy).Value(MeasurementService.MainLinearUnit), MeasurementService.MainLinearUnit.Symbol));
            }
            else
            {
                Remove(EValidationMessageID.ERR_AnchorDistance_B);
            }
            if (flag)
            {
                if (!checkAnchorMinSb1())
                {
                    Add(EValidationType.Error, EValidationMessageID.ERR_AnchorDistance_B, "HDBS.AnchorConfig.Sb", "HDBS.Slab.Da", Ressource.DepencyRessource.TheAnchorDistanceMayNotBeSmallerThan6Da);
                }
                else
                {
                    Remove(EValidationMessageID.ERR_AnchorDistance_B);
                }
            }
        }

        /// <summary>
        /// Maximum spacing Sb in the second direction, gated by bit 0x10 of InputOptions instead of
        /// bit 2.
        /// </summary>
        protected bool checkAnchorSb1(out double maxSy, out string slabThickness)
        {
            maxSy = 0.0;
            slabThickness = "";
            if ((int)Position.AnchorConfigS.InputOptions == ((int)Position.AnchorConfigS.InputOptions | 0x10))
            {
                var value = Position.GeometryS.Slab.H.Value(Linear.mm);
                var flag = Position.GeometryS.Slab.H.Value(Linear.mm) <= 400.001;
                slabThickness = (flag ? "h <= 40" : "h > 40");
                // For h ≤ 400 mm the limit is 1.5h (h = 300 gives 450). Above that it is min(h,
                // 800), so h = 600 gives 600.
                maxSy = (flag ? (1.5 * value) : Math.Min(value, 800.0));
                return Position.AnchorConfigS.Sb.Value(Linear.mm) <= maxSy + 0.001;
            }
            return true;
        }

        protected bool checkAnchorMinSb1()
        {
            // Same 6·Da (or 60 mm) minimum as for Sa, applied to Sb when bit 0x10 is set.
            if ((int)Position.AnchorConfigS.InputOptions == ((int)Position.AnchorConfigS.InputOptions | 0x10))
            {
                var num = double.IsNaN(Position.AnchorConfigS.Da.Value(Linear.mm)) ? 60.0 : (6.0 * Position.AnchorConfigS.Da.Value(Linear.mm));
                return Position.AnchorConfigS.Sb.Value(Linear.mm) >= num - 0.001;
            }
            return true;
        }

        private void setMessageABgreaterD()
        {
            // The smaller of the two column sides is tested. propertyName below points the error
            // at whichever side that is: Column.b when a is larger, otherwise Column.a.
            bool flag = checkABgreaterD(Position, Math.Min(Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit), Position.Geometry.Column[MeasurementService.MainLinearUnit]));
            var dFactorRound = getDFactorRound(Position.Common.UnitCase);
            var propertyName = ((Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit) > Position.Geometry.Column[MeasurementService.MainLinearUnit]) ? "Column.b" : "Column.a");
            if (flag)
            {
                Add(EValidationType.Error, EValidationMessageID.ERR_ABgreaterD, propertyName, "Slab.dm", Ressource.ValueRangeRessource.IsGreaterThan + " Slab.dm * " + dFactorRound.ToString("0.0#"));
            }
            else
            {
                Remove(EValidationMessageID.ERR_ABgreaterD);
            }
        }

        protected bool checkABgreaterD(HDBPosition position, double ab)
        {
            var unitCase = position.Common.UnitCase;
            var dm = position.Geometry.Slab.dm.Value(MeasurementService.MainLinearUnit);
            // Only unit case 10 can fail. For every other unit case the method returns false and
            // the error is removed.
            return unitCase == 10 && ab > getDFactorRound(unitCase) * dm;
        }

        /// <summary>
        /// Candidate anchor diameters in mm, in ascending order. checkAnchorDa picks the largest
        /// one within the height-based bound.
        /// </summary>
        private List<int> anchorDaList = new List<int> { 10, 12, 14, 16, 18, 20, 25 };

        public ValidationKernel(IApplicationService applicationService) : base(applicationService)
        {
        }

        protected override IEnumerable<Action> getAllCheckings()
        {
            // The base checks are copied first, so these three run after them.
            var list = new List<Action>(base.getAllCheckings());
            list.Add(setMessageRhoMax);
            list.Add(setMessageCotThetaRange);
            list.Add(setMessageABgreaterD);
            return list;
        }

        protected void setMessageRhoMax()
        {
            // RhoL is compared with 2.0, and the message reports the limit as 2%.
            if (((IPositionHDBS)Position).Material.RhoL > 2.0)
            {
                Add(EValidationType.Error, EValidationMessageID.ERR_EC2_ReinforcementRatio, "rhoSimple.Rho", string.Empty, Ressource.ValueRangeRessource.IsGreaterThan + " 2%.");
            }
            else
            {
                Remove(EValidationMessageID.ERR_EC2_ReinforcementRatio);
            }
        }

        protected virtual void setMessageCotThetaRange()
        {
            // cot θ is only checked when it is entered by hand or the design code is "ETA".
            // Otherwise any earlier range error is cleared.
            if (((IPositionHDBS)Position).Material.CotThetaOption == EMaterialCotOption.EditOption || Position.Common.DesignCode == "ETA")
            {
                var cotTheta = ((IPositionHDBS)Position).Material.CotTheta;
                if (cotTheta < 1.2)
                {
                    Add(EValidationType.Error, EValidationMessageID.ERR_EC2_CotTheta_Range, "HDBS.Material.CotTheta", string.Empty, Ressource.ValueRangeRessource.IsLowerThan + " 1.2 (39.8°).");
                    // Returning here keeps the lower-bound error, so the upper-bound branch cannot
                    // remove it.
                    return;
                }
                var num = (Position.Common.DesignCode == "ETA") ? 2.5 : 3.0;
                // The limit expressed as an angle θ in degrees: cot θ = 3.0 gives 18.4°, and 2.5
                // gives 21.8°.
                var num2 = Math.Atan(1.0 / num) * 180.0 / Math.PI;
                if (cotTheta > num)
                {
                    Add(EValidationType.Error, EValidationMessageID.ERR_EC2_CotTheta_Range, "HDBS.Material.CotTheta", string.Empty, Ressource.ValueRangeRessource.IsGreaterThan + $" {num:0.#} ({num2:0.0}°).");
                }
                else
                {
                    Remove(EValidationMessageID.ERR_EC2_CotTheta_Range);
                }
            }
            else
            {
                Remove(EValidationMessageID.ERR_EC2_CotTheta_Range);
            }
        }
    }
}
