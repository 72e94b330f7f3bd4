/*
 * Adapts the EC2HDBS kernel to ETA design codes. The spread-of-influence limits are recomputed
 * with coefficients 5.6/2.8 for "ETAA" and 6.0/3.0 otherwise. The effective depth dm is reduced by
 * the column penetration depth for every code except "ETAD". The matching error text names the
 * formula that produced the limit. For unit cases below 100 it appends further checks: footing
 * shear slenderness limits, a risk-of-collision warning for HDBZ elements, an opening inside a
 * steel shear head, and inherited ones. It also replaces the dm minus penetration depth check.
 */
using System;
using System.Collections.Generic;
using SellaVia.Math;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Validation.EC2HDBS;
namespace SOLRITO.Validation.ETA
{
	internal class ValidationKernel : EC2HDBS.ValidationKernel
	{
		/// <summary>
		/// Returns a single limit in the main linear unit for each unit case; unlisted cases give
		/// 0. For example, dm = 200 with no penetration and a = 300 under a non-ETAA code gives
		/// case 2: 6·200 − min(300, 600) = 900. Case 9 halves that to 450, and case 8 gives 1.5·200
		/// = 300.
		/// </summary>
		protected override double getMaxSpreadOfInfluenceDIN(HDBPosition position)
		{
			var dm = position.Geometry.Slab.dm.Value(MeasurementService.MainLinearUnit);
			var a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
			var b = position.Geometry.Column[MeasurementService.MainLinearUnit];
			double num;
			double num2;
			double num4;
			if (position.Common.DesignCode == "ETAA")
			{
				num = 5.6;
				num2 = 2.8;
			}
			else
			{
				num = 6.0;
				num2 = 3.0;
			}
			// Only "ETAD" keeps the full dm. All other codes measure from the column's penetration
			// depth.
			if (position.Common.DesignCode != "ETAD")
			{
				dm -= position.Geometry.Column.get_PenetrationDepth(MeasurementService.MainLinearUnit);
			}
			switch (position.Common.UnitCase)
			{
			case 3:
				return num * dm - Math.Min(b, num2 * dm);
			case 4:
				// Unit case 4 has two limits and is computed by getMaxSpreadOfInfluenceDINCase4,
				// which returns both.
				throw new InvalidOperationException("getMaxSpreadOfInfluenceDINCase4");
			case 8:
				// num2 / 2 is 1.5 normally and 1.4 for "ETAA".
				return num2 / 2.0 * dm;
			case 2:
				return num * dm - Math.Min(a, num2 * dm);
			case 9:
				num4 = (num * dm - Math.Min(a, num2 * dm)) / 2.0;
				return num4;
			default:
				return 0.0;
			}
		}

		/// <summary>
		/// Gives both limits for unit case 4, using the same coefficients and dm reduction as the
		/// single-limit method. For any other unit case both outputs stay NaN.
		/// </summary>
		protected override void getMaxSpreadOfInfluenceDINCase4(HDBPosition position, out double maxA, out double maxB)
		{
			var dm = position.Geometry.Slab.dm.Value(MeasurementService.MainLinearUnit);
			var a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
			var b = position.Geometry.Column[MeasurementService.MainLinearUnit];
			maxA = (maxB = double.NaN);
			double num;
			double num2;
			if (position.Common.DesignCode == "ETAA")
			{
				num = 5.6;
				num2 = 2.8;
			}
			else
			{
				num = 6.0;
				num2 = 3.0;
			}
			if (position.Common.DesignCode != "ETAD")
			{
				dm -= position.Geometry.Column.get_PenetrationDepth(MeasurementService.MainLinearUnit);
			}
			if (position.Common.UnitCase == 4)
			{
				// The limits are crossed: maxA subtracts column side b and maxB subtracts side a.
				// For example, dm = 200, a = 300, b = 500 gives maxA = 1200 − 500 = 700 and maxB =
				// 1200 − 300 = 900.
				maxA = num * dm - Math.Min(b, num2 * dm);
				maxB = num * dm - Math.Min(a, num2 * dm);
			}
		}

		protected override string getMaxDOnSpreadOfInfluenceText(HDBPosition position, Default.ValidationKernel.EResultSpreadOfInfluence result)
		{
			if (result == Default.ValidationKernel.EResultSpreadOfInfluence.NoError)
			{
				// No error has no limit to report, so the text is empty.
				return string.Empty;
			}
			// The limit value is followed by the formula that produced it. Each case's text
			// matches the branch of getMaxSpreadOfInfluenceDIN for that result.
			var text = getMaxDOnSpreadOfInfluence(position).ToString();
			var num = (position.Common.DesignCode == "ETAA") ? 5.6 : 6.0;
			var num2 = (position.Common.DesignCode == "ETAA") ? 2.8 : 3.0;
			switch (result)
			{
			case Default.ValidationKernel.EResultSpreadOfInfluence.Case2:
				text += $" (({num:0.0} * Slab.dm - [Min(Column.a, {num2:0.0} * Slab.dm)]))";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Case3:
				text += $" (({num:0.0} * Slab.dm - [Min(Column.b, {num2:0.0} * Slab.dm)]))";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Case4:
				throw new InvalidOperationException();
			case Default.ValidationKernel.EResultSpreadOfInfluence.Dm28:
				text += " (3.0 * Slab.dm)";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Dm14:
				text += $" ({num2 / 2.0:0.0} * Slab.dm)";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Dm15:
				text += " (1.5 * Slab.dm)";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.H2:
				text += " (2 * Slab.h)";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.W2:
				// W2 adds a formula only for unit cases 8 and 9; for any other case the bare value
				// is shown.
				if (position.Common.UnitCase == 8)
				{
					text += " (2 * Column.b)";
				}
				else if (position.Common.UnitCase == 9)
				{
					text += " (2 * Column.a)";
				}
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Case9DINAOrDM:
				text += " ((6.0 * Slab.dm - [Min(Column.a, 3.0 * Slab.dm)]) /2)";
				break;
			case Default.ValidationKernel.EResultSpreadOfInfluence.Case9DINA:
				text += " (Column.a)";
				break;
			}
			return $"{Ressource.ValueRangeRessource.IsGreaterThan} {text}";
		}

		public ValidationKernel(IApplicationService applicationService)
			: base(applicationService)
		{
		}

		protected override IEnumerable<Action> getAllCheckings()
		{
			// The cast works because the EC2HDBS base returns a List<Action>. The list is extended
			// in place.
			var list = (List<Action>)base.getAllCheckings();
			// These checks are added only for unit cases below 100.
			if (Position.Common.UnitCase < 100)
			{
				list.Add(setMessageSingleFoundationLambda1_25);
				list.Add(setMessageSingleFoundationLambda4_5);
				list.Add(setMessagesVdE_Greater_Vd);
				list.Add(setRiskOfCollisionBetweenReinforcement);
				list.Add(setMessageIsOpeningInsideDuraSteelShearHead);
				list.Add(setMessageCompleteElements);
			}
			return list;
		}

		private void setRiskOfCollisionBetweenReinforcement()
		{
			// The warning is cleared first, so it never survives a later change to a non-HDBZ
			// arrangement.
			Remove(EValidationMessageID.WAR_RiskOfCollisionBetweenReinforcement);
			if (Position.Arrangement.Art != Contracts.EnumDictionary.HDBArt.HDBZ)
			{
				return;
			}
			// Warns when dm reaches no higher than h − cu − 30 mm. For example, h = 300 and cu =
			// 40 give 230, so dm = 230 warns and dm = 240 does not, unless bar spacing below 120
			// mm triggers the warning anyway.
			var num = Position.Geometry.Slab.h.Value(Linear.mm) - Position.Geometry.Slab.Cu.Value(Linear.mm) - 30.0;
			if (Position.Geometry.Slab.dm.Value(Linear.mm) <= num || checkReinforcementDistance_LT_120())
			{
				Add(EValidationType.Warning, EValidationMessageID.WAR_RiskOfCollisionBetweenReinforcement, "", "", Ressource.DepencyRessource.PotentialConflictBetweenLongitudinalReinforcementsAndHDBZElementsInCaseOfAMultiLayeredHighlyReinforcedAreaItIsRecommendedToEnsureAProperReinforcementLayoutAndAssembly);
			}
		}

		/// <summary>
		/// True only for HDBZ arrangements whose smaller bar spacing in either direction is under
		/// 120 mm. Reinforcement entered in other ways never counts.
		/// </summary>
		protected bool checkReinforcementDistance_LT_120()
		{
			switch (Position.Geometry.Slab.ReinforcementInputOptionIndex)
			{
			case EInputOptionsReinforcement.BarDistanceAndDiameter:
			{
				var rhoProvider = Position.Geometry.Slab.RhoProvider as BarDistanceAndDiameter;
				var flag = Math.Min(rhoProvider.get_BarDistanceX(Linear.mm), rhoProvider.get_BarDistanceY(Linear.mm)) < 119.999;
				return Position.Arrangement.Art == Contracts.EnumDictionary.HDBArt.HDBZ && flag;
			}
			case EInputOptionsReinforcement.BarCountAndDiameter:
			{
				var rhoProvider = Position.Geometry.Slab.RhoProvider as BarCountAndDiameter;
				// Spacing is derived per 1000 mm from the bar count, so 10 bars give 100 mm and
				// trigger the check.
				var flag = Math.Min(MathPlus.RoundDownCommonFactor(1000.0 / rhoProvider.BarCountX, 1), MathPlus.RoundDownCommonFactor(1000.0 / rhoProvider.BarcountY, 1)) < 119.999;
				return Position.Arrangement.Art == Contracts.EnumDictionary.HDBArt.HDBZ && flag;
			}
			default:
				return false;
			}
		}

		/// <summary>
		/// Shear slenderness of a single footing is the cantilever (LX − a)/2 divided by dm. The
		/// smaller of the two directions is used, so the tighter side decides. For example, LX =
		/// 2000, a = 400 and dm = 500 give 800/500 = 1.6, which passes the 1.25 minimum.
		/// </summary>
		private void setMessageSingleFoundationLambda1_25()
		{
			if (Position.Geometry.Slab.SlabType != Contracts.EnumDictionary.SlabTyp.SingleFoundation)
			{
				Remove(EValidationMessageID.ERR_SingleFoundationLambdaLittle1_25);
				return;
			}
			// The error is cleared before recomputing, so it does not remain after the input is
			// corrected. Unit cases other than 1 and 5 leave it cleared.
			Remove(EValidationMessageID.ERR_SingleFoundationLambdaLittle1_25);
			var val = (Position.Geometry.Slab.SingleFoundationLX[MeasurementService.MainLinearUnit] - Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit)) / 2.0;
			switch (Position.Common.UnitCase)
			{
			case 1:
				val = Math.Min(val, (Position.Geometry.Slab.SingleFoundationLY[MeasurementService.MainLinearUnit] - Position.Geometry.Column[MeasurementService.MainLinearUnit]) / 2.0);
				break;
			case 5:
				// In unit case 5 the Y cantilever subtracts side a instead of the indexer value b.
				val = Math.Min(val, (Position.Geometry.Slab.SingleFoundationLY[MeasurementService.MainLinearUnit] - Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit)) / 2.0);
				break;
			default:
				return;
			}
			var num = Position.Geometry.Slab.dm.Value(MeasurementService.MainLinearUnit);
			if (val / num < 1.249999)
			{
				Add(EValidationType.Error, EValidationMessageID.ERR_SingleFoundationLambdaLittle1_25, "Slab.dm", "", string.Format(Ressource.DepencyRessource.TheFootingIsTooCompactPunchingShearDesignI, 1.25));
			}
		}

		/// <summary>
		/// Mirror of the 1.25 check, using the larger cantilever against an upper bound of 4.5. For
		/// example, LX = LY = 3000, a = b = 300 and dm = 300 give 1350/300 = 4.5, which is within
		/// the 0.0001 tolerance and raises no error.
		/// </summary>
		private void setMessageSingleFoundationLambda4_5()
		{
			if (Position.Geometry.Slab.SlabType != Contracts.EnumDictionary.SlabTyp.SingleFoundation)
			{
				Remove(EValidationMessageID.ERR_SingleFoundationLambdaGreater4_5);
				return;
			}
			Remove(EValidationMessageID.ERR_SingleFoundationLambdaGreater4_5);
			var val = (Position.Geometry.Slab.SingleFoundationLX[MeasurementService.MainLinearUnit] - Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit)) / 2.0;
			switch (Position.Common.UnitCase)
			{
			case 1:
				val = Math.Max(val, (Position.Geometry.Slab.SingleFoundationLY[MeasurementService.MainLinearUnit] - Position.Geometry.Column[MeasurementService.MainLinearUnit]) / 2.0);
				break;
			case 5:
				val = Math.Max(val, (Position.Geometry.Slab.SingleFoundationLY[MeasurementService.MainLinearUnit] - Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit)) / 2.0);
				break;
			default:
				return;
			}
			var num = Position.Geometry.Slab.dm.Value(MeasurementService.MainLinearUnit);
			if (val / num > 4.5001)
			{
				Add(EValidationType.Error, EValidationMessageID.ERR_SingleFoundationLambdaGreater4_5, "Slab.dm", "", string.Format(Ressource.DepencyRessource.TheShearSlendernessOfTheFootingIsVeryLarge, 4.5));
			}
		}

		protected override void setMessageDmHa120()
		{
			// The remaining depth dm minus penetration depth must be at least 120 mm, with a 0.001
			// mm tolerance.
			if (Position.Geometry.Slab.dm.Value(Linear.mm) - Position.Geometry.Column.get_PenetrationDepth(Linear.mm) < 119.999)
			{
				Add(EValidationType.Error, EValidationMessageID.ERR_DmHa120, "Slab.dm", "Column.PenetrationDepth", $"{"Slab.dm"} - {"Column.PenetrationDepth"} {Ressource.ValueRangeRessource.IsLowerThan} {"120 mm"}");
			}
			else
			{
				Remove(EValidationMessageID.ERR_DmHa120);
			}
			// The separate Y-direction variant of this error is always cleared here, so only the
			// single check above can report it.
			Remove(EValidationMessageID.ERR_DmHa120_Y);
		}

		private void setMessageFDBII_SlabThicknessIsTooHigh()
		{
			// For the FDB product, the clear height h − co − cu may not exceed 300 mm.
			if (Position.Common.Product == EProduct.FDB && Position.Geometry.Slab.h.Value(Linear.mm) - Position.Geometry.Slab.Co.Value(Linear.mm) - Position.Geometry.Slab.Cu.Value(Linear.mm) > 300.00001)
			{
				Add(EValidationType.Error, EValidationMessageID.ERR_FDBII_SlabThicknessIsTooHigh, "Slab.h", "Slab.co", "Die Höhe der FDB II - Gitterträger ist größer als 300 mm!");
			}
			else
			{
				Remove(EValidationMessageID.ERR_FDBII_SlabThicknessIsTooHigh);
			}
		}

		private void setMessageIsOpeningInsideDuraSteelShearHead()
		{
			if (checkIsOpeningInsideDuraSteelShearHead(Position))
			{
				// The existing message with this ID is removed before it is added again.
				Remove(EValidationMessageID.ERR_OpeningInsideDuraSteelShearHead);
				Add(EValidationType.Error, EValidationMessageID.ERR_OpeningInsideDuraSteelShearHead, string.Empty, string.Empty, Ressource.DepencyRessource.SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfMeldatorInfo);
			}
			else
			{
				Remove(EValidationMessageID.ERR_OpeningInsideDuraSteelShearHead);
			}
		}

		/// <summary>
		/// True only for a DURASteelShearHead arrangement whose shear head reports an opening
		/// inside.
		/// </summary>
		protected virtual bool checkIsOpeningInsideDuraSteelShearHead(HDBPosition position)
		{
			return Position.Arrangement.Art == Contracts.EnumDictionary.HDBArt.DURASteelShearHead && Position.StealShearHead.IsOpeningInside;
		}
	}
}
