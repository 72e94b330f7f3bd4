/*
 * Reuses the EC2HDBS checks unchanged and only replaces the cot θ range check. In this version cot
 * θ is always checked, with a lower bound of 1.0 and an upper bound that depends on whether tiered
 * reinforcement is used.
 */
using System;
using System.Collections.Generic;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Validation.EC2HDBS;
namespace SOLRITO.Validation.ETAAHDBS
{
	internal class ValidationKernel : EC2HDBS.ValidationKernel
	{
		public ValidationKernel(IApplicationService applicationService)
			: base(applicationService)
		{
		}

		protected override IEnumerable<Action> getAllCheckings()
		{
			return new List<Action>(base.getAllCheckings());
		}

		protected override void setMessageCotThetaRange()
		{
			var position = Position;
			// The upper bound is 1.667 with tiered reinforcement (θ ≈ 31.0°) and 2.5 otherwise (θ
			// ≈ 21.8°). The lower bound of 1.0 corresponds to θ = 45.0°.
			var num = ((IPositionHDBS)position).Material.IsTieredReinforcement ? 1.667 : 2.5;
			var cotTheta = ((IPositionHDBS)position).Material.CotTheta;
			if (cotTheta < 1.0)
			{
				var num2 = Math.Atan(1.0) * 180.0 / Math.PI;
				Add(EValidationType.Error, EValidationMessageID.ERR_EC2_CotTheta_Range, "HDBS.Material.CotTheta", string.Empty, $"{Ressource.ValueRangeRessource.IsLowerThan} {1.0:0.###} ({num2:0.0}°).");
			}
			else if (cotTheta > num)
			{
				var num2 = Math.Atan(1.0 / num) * 180.0 / Math.PI;
				Add(EValidationType.Error, EValidationMessageID.ERR_EC2_CotTheta_Range, "HDBS.Material.CotTheta", string.Empty, $"{Ressource.ValueRangeRessource.IsGreaterThan} {num:0.###} ({num2:0.0}°).");
			}
			else
			{
				Remove(EValidationMessageID.ERR_EC2_CotTheta_Range);
			}
		}
	}
}
