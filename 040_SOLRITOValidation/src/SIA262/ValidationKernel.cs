/*
 * Adds SIA 262 rules on top of the default validation kernel: per-unit-case factors, special
 * spread-of-influence handling for unit cases 8 and 9, and ten extra checks appended to the base
 * check sequence. Each extra check pairs a setMessage method with a check predicate. The predicate
 * reads the current Position's geometry or loads and returns a bool; the setter then adds or
 * removes a message by ID, so a rerun also clears messages that no longer apply. Several
 * predicates only fire for the four SIA 262 design-code strings. Some messages drop from error to
 * warning when PlusService is enabled or the arrangement is a steel shear head.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ASFrame.Extensions;

using SellaVia.Measurement;

using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Validation;
using SOLRITO.Validation.Default;
using SOLRITO.Validation.Ressource;

namespace SOLRITO.Validation.SIA262
{
    /// <summary>
    /// The SIA 262 kernel; it inherits the message list, Position and the check-running loop from
    /// the default kernel and overrides only the factors and checks below.
    /// </summary>
    class ValidationKernel : SOLRITO.Validation.Default.ValidationKernel
    {
        /// <summary>
        /// Returns a fixed edge-distance factor of 6.0 in place of the base value.
        /// </summary>
        protected override double getEdgeDistanceFactor()
        {
            return 6.0;
        }

        /// <summary>
        /// Maps unit case to an integer factor; any unit case not listed, including 0 and values of
        /// 11 or more, yields 0. It differs from getSIADmBFactor only for unit cases 2 (6 vs 3), 3
        /// (3 vs 6) and 9 (6 vs 3).
        /// </summary>
        protected override int getSIADmAFactor(HDBPosition position)
        {
            switch (position.Common.UnitCase)
            {
                case 1:
                case 10:
                    return 12;
                case 2:
                    return 6;
                case 3:
                    return 3;
                case 4:
                    return 3;
                case 5:
                case 6:
                case 7:
                    return 4;
                case 8:
                case 9:
                    return 6;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Companion of getSIADmAFactor; for example, unit case 2 gives 3 here but 6 there, and
        /// unit case 8 gives 6 in both.
        /// </summary>
        protected override int getSIADmBFactor(HDBPosition position)
        {
            switch (position.Common.UnitCase)
            {
                case 1:
                case 10:
                    return 12;
                case 2:
                    return 3;
                case 3:
                    return 6;
                case 4:
                    return 3;
                case 5:
                case 6:
                case 7:
                    return 4;
                case 8:
                    return 6;
                case 9:
                    return 3;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Reports a too-large a/b ratio only when a perimeter calculation exists and the column is
        /// not a blade column. Unit cases 5 to 7 are always exempt. Both sides are read in the main
        /// linear unit, so the ratio does not depend on the unit chosen.
        /// </summary>
        protected override bool checkAgreaterFactorB(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];
            if (PerimeterService.PerimeterCalculation != null && !PerimeterService.PerimeterCalculation.aIsBladeColumn)
            {
                // For unit cases outside 5..7, flags when a exceeds getAgreaterFactorB(unitCase)
                // times b.
                if (unitCase < 5 || unitCase > 7)
                    return a > this.getAgreaterFactorB(unitCase) * b;
            }
            return false;
        }

        /// <summary>
        /// Unit cases other than 8 and 9 fall through to the base behaviour. Case 9 limits side a
        /// and case 8 limits side b against 1.5 times the larger of dm and DmY, all in mm. Example
        /// for case 9: dm=200, DmY=220, a=150 gives 1.5*220 - 2*150 = 30, which is not below -1e-5.
        /// ERR_BgreaterA is therefore removed, and a spread-of-influence error on Column.b is
        /// raised if the comparison failed.
        /// </summary>
        protected override void setMessageDgreaterSpreadOfInfluence()
        {
            ValidationKernel.EResultSpreadOfInfluence sioiComparisonResult = this.checkDgreaterSpreadOfInfluence(this.Position);
            int unitCase = this.Position.Common.UnitCase;
            if (unitCase != 8)
            {
                if (unitCase != 9)
                {
                    base.setMessageDgreaterSpreadOfInfluence();
                    return;
                }
                double Column_a = this.Position.Geometry.Column.get_a(Linear.mm);
                double Column_b = this.Position.Geometry.Column[Linear.mm];
                // Uses the larger of the two effective depths, so a split slab is judged by its
                // thicker direction.
                double num = Math.Max(this.Position.Geometry.Slab.dm.get_Value(Linear.mm), this.Position.Geometry.Slab.DmY.get_Value(Linear.mm));
                // The -1e-5 tolerance treats 1.5*num equal to 2*a as satisfied despite rounding in
                // the mm conversion.
                if (1.5 * num - 2.0 * Column_a > -1E-05)
                    this.Remove(EValidationMessageID.ERR_BgreaterA);
                // In unit case 9 the A-side spread-of-influence message never applies, so it is
                // cleared unconditionally.
                this.Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                if (sioiComparisonResult == ValidationKernel.EResultSpreadOfInfluence.NoError)
                {
                    this.Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    return;
                }
                // The message points at Slab.dm unless the design code is one of the SIA 262
                // strings and DmY is larger, in which case it points at Slab.DmY.
                string str1 = "Slab.dm";
                string s = this.Position.Common.DesignCode;
                if (s == "SIA 262" || s == "SIA 262 03" || s == "SIA 262:2013" || s == "SIA 262:2013 03")
                {
                    if (this.Position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit) < this.Position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit))
                        str1 = "Slab.DmY";
                }
                // Cleared first so the message is recreated with the current field name and text,
                // or stays absent when the condition at the next step returns early.
                this.Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                if (1.5 * num - 2.0 * Column_a <= -1E-05)
                    return;
                this.Add(EValidationType.Error, EValidationMessageID.ERR_DgreaterSOI_B, "Column.b", str1, this.getMaxDOnSpreadOfInfluenceText(this.Position, sioiComparisonResult).ToString());
                return;
            }
            // Case 8 mirrors case 9 with sides swapped: side b is compared, and the A-side message
            // is the one managed.
            double Column_a1 = this.Position.Geometry.Column.get_a(Linear.mm);
            double Column_b1 = this.Position.Geometry.Column[Linear.mm];
            double num1 = Math.Max(this.Position.Geometry.Slab.dm.get_Value(Linear.mm), this.Position.Geometry.Slab.DmY.get_Value(Linear.mm));
            if (1.5 * num1 - 2.0 * Column_b1 > -1E-05)
                this.Remove(EValidationMessageID.ERR_AgreaterB);
            if (sioiComparisonResult == ValidationKernel.EResultSpreadOfInfluence.NoError)
            {
                this.Remove(EValidationMessageID.ERR_DgreaterSOI_A);
            }
            else
            {
                string str1 = "Slab.dm";
                string s = this.Position.Common.DesignCode;
                if (s == "SIA 262" || s == "SIA 262 03" || s == "SIA 262:2013" || s == "SIA 262:2013 03")
                {
                    if (this.Position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit) < this.Position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit))
                        str1 = "Slab.DmY";
                }
                // Same remove-then-add pattern as case 9; the error is added only when 1.5*num1 is
                // at least 2*b within the 1e-5 tolerance.
                this.Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                if (1.5 * num1 - 2.0 * Column_b1 > -1E-05)
                    this.Add(EValidationType.Error, EValidationMessageID.ERR_DgreaterSOI_A, "Column.a", str1, this.getMaxDOnSpreadOfInfluenceText(this.Position, sioiComparisonResult).ToString());
            }
            // In unit case 8 the B-side message never applies, so it is cleared on every path
            // through this branch.
            this.Remove(EValidationMessageID.ERR_DgreaterSOI_B);
        }

        /// <summary>
        /// Raises an error when checkSIA262hacPilz holds and otherwise clears it. The remove before
        /// add keeps a single current instance of the message.
        /// </summary>
        private void setMessageSIA262hacPilz()
        {
            if (this.checkSIA262hacPilz(this.Position))
            {
                this.Position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit);
                this.Position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit);
                this.Remove(EValidationMessageID.ERR_SIA262_hacPilz);
                this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_hacPilz, "Column.PenetrationDepth", "SteelShearHead.c", string.Format(DepencyRessource.TheColumnPenetrationDepthMustNotBeGreaterT));
            }
            else
                this.Remove(EValidationMessageID.ERR_SIA262_hacPilz);
        }

        /// <summary>
        /// True only for SIA 262 design codes and a steel shear head arrangement, when the head
        /// value is smaller than the column penetration depth. Example: head 30 mm with penetration
        /// depth 35 mm gives -5 &lt; -0.0001, so it is flagged.
        /// </summary>
        protected virtual bool checkSIA262hacPilz(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            if (!(s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")))
                return false;
            if (this.Position.Arrangement.Art != HDBArt.e_IsSteelShearHead)
                return false;
            double mm1 = position.StealShearHead[Linear.mm];
            double mm2 = position.Geometry.Column.get_PenetrationDepth(Linear.mm);
            // The -0.0001 mm tolerance lets a penetration depth equal to the head value pass.
            return mm1 - mm2 < -0.0001;
        }

        /// <summary>
        /// The second field name switches from Slab.cu to Slab.co for bottom plates and single
        /// foundations, matching the cover that checkSIA262hacRISS compares against.
        /// </summary>
        private void setMessageSIA262hacRISS()
        {
            if (this.checkSIA262hacRISS(this.Position))
            {
                this.Position.Geometry.Slab.Cu.get_Value(Linear.mm);
                string str = "Slab.cu";
                if (this.Position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || this.Position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
                {
                    this.Position.Geometry.Slab.Co.get_Value(Linear.mm);
                    str = "Slab.co";
                }

                this.Remove(EValidationMessageID.ERR_SIA262_hacRISS);
                this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_hacRISS, "Column.PenetrationDepth", str, string.Format(ValueRangeRessource.TheColumnPenetrationDepthMustNotBeGreaterT));
            }
            else
                this.Remove(EValidationMessageID.ERR_SIA262_hacRISS);
        }

        /// <summary>
        /// Applies only to SIA 262 design codes with the LANLADEX_RISS_31 arrangement. It flags a
        /// column penetration depth that exceeds the relevant concrete cover. Example: cu=30 mm and
        /// depth 40 mm gives -10 &lt; -0.0001, so it is flagged.
        /// </summary>
        protected virtual bool checkSIA262hacRISS(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            if (!(s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")))
                return false;
            if (this.Position.Arrangement.Art != HDBArt.LANLADEX_RISS_31)
                return false;
            double num1 = this.Position.Geometry.Slab.Cu.get_Value(Linear.mm);
            // Bottom plates and single foundations are measured against the top cover co instead
            // of the bottom cover cu.
            if (this.Position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || this.Position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
                num1 = this.Position.Geometry.Slab.Co.get_Value(Linear.mm);
            double mm = position.Geometry.Column.get_PenetrationDepth(Linear.mm);
            return num1 - mm < -0.0001;
        }

        /// <summary>
        /// Passes the smaller column side to checkABgreaterD, and names that same smaller side as
        /// the offending field. When a &gt; b, b is the smaller side, hence "Column.b". The message
        /// text shows the factor formatted as "0.0#", for example 1.5 -&gt; "1.5" and 2 -&gt;
        /// "2.0".
        /// </summary>
        protected virtual void setMessageABgreaterD()
        {
            int num = this.checkABgreaterD(this.Position, Math.Min(this.Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit), this.Position.Geometry.Column[MeasurementService.MainLinearUnit])) ? 1 : 0;
            double num2 = this.getDFactorRound(this.Position.Common.UnitCase);
            string str = this.Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit) > this.Position.Geometry.Column[MeasurementService.MainLinearUnit] ? "Column.b" : "Column.a";
            if (num != 0)
                this.Add(EValidationType.Error, EValidationMessageID.ERR_ABgreaterD, str, "Slab.dm", string.Concat(new object[]
                {
                    ValueRangeRessource.IsGreaterThan,
                    " Slab.dm * ",
                    num2.ToString("0.0#")
                }));
            else
                this.Remove(EValidationMessageID.ERR_ABgreaterD);
        }

        /// <summary>
        /// Only unit case 10 can fail. For that case it flags when ab exceeds getDFactorRound(10)
        /// times dm, both in the main linear unit; every other unit case returns false.
        /// </summary>
        protected bool checkABgreaterD(HDBPosition position, double ab)
        {
            int unitCase = position.Common.UnitCase;
            return unitCase == 10 && ab > this.getDFactorRound(unitCase) * position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit);
        }

        /// <summary>
        /// The ten SIA checks run after all base checks and in the listed order. For unit cases of
        /// 100 or more an empty array is appended, so only the base checks run and messages owned
        /// by these setters are neither added nor cleared.
        /// </summary>
        protected override IEnumerable<Action> getAllCheckings() =>
          base.getAllCheckings().Concat(this.Position.Common.UnitCase < 100 ? new Action[10]
          {
        new Action(this.setMessageSIA262cPilz),
        new Action(this.setMessageSIA262hacPilz),
        new Action(this.setMessageSIA262hacRISS),
        new Action(this.setMessageSIA262ke),
        new Action(this.setMessageSIA262keDynamic),
        new Action(this.setMessageDintHC),
        new Action(this.setMessageSint),
        new Action(this.setMessageABgreaterD),
        new Action(this.setMessagesDmYHC),
        new Action(this.setMessageSIA262IsOpiningInsideSteelShearHead)
          } : new Action[0]);

        /// <summary>
        /// Handles the lower and upper bounds independently; a value below 0.5 raises a warning and
        /// a value above 1.0 raises an error. Example: 0.3 produces "0.3 &lt;lower-than text&gt;
        /// 0.5.".
        /// </summary>
        private void setMessageSIA262keDynamic()
        {
            if (this.checkSIA262keDynamicLT_05(this.Position))
                this.Add(EValidationType.Warning, EValidationMessageID.WAR_SIA262_keDyn, "DynamicLoads.dynLoadIncreasePercent", "", this.Position.Loads.DynamicLoad.dynLoadIncreasePercent.ToString("0.0##") + " " + ValueRangeRessource.IsLowerThan + " " + 0.5.ToString("0.0") + ".");
            else
                this.Remove(EValidationMessageID.WAR_SIA262_keDyn);
            if (this.checkSIA262keDynamicGT_1(this.Position))
                this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_keDyn, "DynamicLoads.dynLoadIncreasePercent", "", this.Position.Loads.DynamicLoad.dynLoadIncreasePercent.ToString("0.0##") + " " + ValueRangeRessource.IsGreaterThan + " " + 1.0.ToString("0.0") + ".");
            else
                this.Remove(EValidationMessageID.ERR_SIA262_keDyn);
        }

        /// <summary>
        /// The 0.4999999 threshold lets exactly 0.5 pass despite floating-point noise.
        /// </summary>
        protected virtual bool checkSIA262keDynamicLT_05(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            return (s == "SIA 262" || s == "SIA 262 03" || s == "SIA 262:2013" || s == "SIA 262:2013 03") && this.Position.Loads.DynamicLoad.dynLoadIncreasePercent < 0.4999999;
        }

        /// <summary>
        /// Likewise 1.0000001 lets exactly 1.0 pass.
        /// </summary>
        protected virtual bool checkSIA262keDynamicGT_1(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            return (s == "SIA 262" || s == "SIA 262 03" || s == "SIA 262:2013" || s == "SIA 262:2013 03") && this.Position.Loads.DynamicLoad.dynLoadIncreasePercent > 1.0000001;
        }

        /// <summary>
        /// Works only when the slab carries an SIA 262:2013 material option; without one, all six
        /// DintX/DintY messages are cleared.
        /// </summary>
        private void setMessageDintHC()
        {
            SOLRITO.Project.SIA2622013MaterialOption materialOption = this.Position.Geometry.Slab.MaterialOptions.GetMaterialOption<SOLRITO.Project.SIA2622013MaterialOption>();
            if (materialOption != null)
            {
                // IsTop decides whether the limit uses the top cover co or the bottom cover cu.
                // Only the matching CO or CU message is added, and the opposite one is removed so
                // a changed slab type leaves no stale message.
                bool flag = ValidationKernel.IsTop(this.Position.Geometry.Slab.SlabType);
                if (this.checkDintHC(this.Position, materialOption.TotalCollapseOption.DintX.get_Value(MeasurementService.MainLinearUnit)))
                {
                    if (flag)
                    {
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintX_HC, "Slab.MaterialOptions.DintX", "Slab.h", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.co");
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintX_CO, "Slab.MaterialOptions.DintX", "Slab.co", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.co");
                        this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CU);
                    }
                    else
                    {
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintX_HC, "Slab.MaterialOptions.DintX", "Slab.h", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.cu");
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintX_CU, "Slab.MaterialOptions.DintX", "Slab.cu", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.cu");
                        this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CO);
                    }
                }
                else
                {
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CO);
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CU);
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_HC);
                }
                // The Y direction repeats the X logic independently, so X and Y messages can be
                // present at the same time.
                if (this.checkDintHC(this.Position, materialOption.TotalCollapseOption.DintY.get_Value(MeasurementService.MainLinearUnit)))
                {
                    if (flag)
                    {
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintY_HC, "Slab.MaterialOptions.DintY", "Slab.h", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.co");
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintY_CO, "Slab.MaterialOptions.DintY", "Slab.co", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.co");
                        this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CU);
                        return;
                    }
                    else
                    {
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintY_HC, "Slab.MaterialOptions.DintY", "Slab.h", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.cu");
                        this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_2013_DintY_CU, "Slab.MaterialOptions.DintY", "Slab.cu", ValueRangeRessource.IsGreaterThan + " Slab.h - Slab.cu");
                        this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CO);
                        return;
                    }
                }
                else
                {
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CO);
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CU);
                    this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_HC);
                }
            }
            else
            {
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CO);
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_CU);
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintX_HC);
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CO);
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_CU);
                this.Remove(EValidationMessageID.ERR_SIA262_2013_DintY_HC);
            }
        }

        /// <summary>
        /// Both Sint messages are cleared up front, so each path only has to add the ones that
        /// currently fail. This includes the early return when SintY is fine and the case with no
        /// SIA 262:2013 material option.
        /// </summary>
        private void setMessageSint()
        {
            SOLRITO.Project.SIA2622013MaterialOption materialOption = this.Position.Geometry.Slab.MaterialOptions.GetMaterialOption<SOLRITO.Project.SIA2622013MaterialOption>();
            this.Remove(EValidationMessageID.ERR_SIA262_2013_SintX);
            this.Remove(EValidationMessageID.ERR_SIA262_2013_SintY);
            if (materialOption != null)
            {
                // Steel shear head arrangements get these findings as warnings; all others get
                // errors.
                EValidationType validationType = EValidationType.Error;
                if (this.Position.Arrangement.Art == HDBArt.e_IsSteelShearHead)
                    validationType = EValidationType.Warning;
                if (this.checkSintXA(this.Position, materialOption.TotalCollapseOption.SintX.get_Value(MeasurementService.MainLinearUnit)))
                {
                    // The comparison always uses side a, while the message names Column.b for unit
                    // case 9 and Column.a otherwise.
                    if (this.Position.Common.UnitCase == 9)
                        this.Add(validationType, EValidationMessageID.ERR_SIA262_2013_SintX, "Slab.MaterialOptions.SintX", "Column.b", ValueRangeRessource.IsGreaterThan + " Column.b");
                    else
                        this.Add(validationType, EValidationMessageID.ERR_SIA262_2013_SintX, "Slab.MaterialOptions.SintX", "Column.a", ValueRangeRessource.IsGreaterThan + " Column.a");
                }
                if (!this.checkSintYB(this.Position, materialOption.TotalCollapseOption.SintY.get_Value(MeasurementService.MainLinearUnit)))
                    return;
                // Unit cases 8 and 9 name Column.a in the SintY message, and the others name
                // Column.b.
                if (this.Position.Common.UnitCase == 8 || this.Position.Common.UnitCase == 9)
                    this.Add(validationType, EValidationMessageID.ERR_SIA262_2013_SintY, "Slab.MaterialOptions.SintY", "Column.a", ValueRangeRessource.IsGreaterThan + " Column.a");
                else
                    this.Add(validationType, EValidationMessageID.ERR_SIA262_2013_SintY, "Slab.MaterialOptions.SintY", "Column.b", ValueRangeRessource.IsGreaterThan + " Column.b");
            }
        }

        /// <summary>
        /// Flags an internal depth that reaches or exceeds h minus the relevant cover, with no
        /// tolerance. Example: top slab h=300 and co=40 gives a limit of 260, so a DintX of 260 is
        /// already flagged.
        /// </summary>
        protected virtual bool checkDintHC(HDBPosition position, double dInt)
        {
            double mm = position.Geometry.Slab.h.get_Value(MeasurementService.MainLinearUnit);
            return dInt >= mm - (ValidationKernel.IsTop(position.Geometry.Slab.SlabType) ? position.GetCo().get_Value(MeasurementService.MainLinearUnit) : position.GetCu().get_Value(MeasurementService.MainLinearUnit));
        }

        /// <summary>
        /// Flags sInt when it exceeds side a by more than 0.001 main units. Example: with a=300,
        /// 300.0005 passes and 300.002 fails.
        /// </summary>
        protected virtual bool checkSintXA(HDBPosition position, double sInt)
        {
            double num = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            return sInt > num + 0.001;
        }

        /// <summary>
        /// Compares against side b by default, but against side a for unit cases 5 to 8; the same
        /// 0.001 tolerance applies.
        /// </summary>
        protected virtual bool checkSintYB(HDBPosition position, double sInt)
        {
            double num = position.Geometry.Column[MeasurementService.MainLinearUnit];
            int unitCase = position.Common.UnitCase;
            if (unitCase >= 5 && unitCase <= 8)
                num = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            return sInt > num + 0.001;
        }

        /// <summary>
        /// GetValueBySlabPosition picks between its two arguments by slab position. property1 and
        /// property2 therefore name the cover and message that match the slab. property3 passes the
        /// message pair reversed, so it is always the opposite cover's message, which is removed.
        /// </summary>
        protected void setMessagesDmYHC()
        {
            if (this.checkDmYHC(this.Position))
            {
                string property1 = this.Position.GetValueBySlabPosition<string>("Slab.co", "Slab.cu");
                EValidationMessageID property2 = this.Position.GetValueBySlabPosition<EValidationMessageID>(EValidationMessageID.ERR_DmYHC_CO, EValidationMessageID.ERR_DmYHC_CU);
                EValidationMessageID property3 = this.Position.GetValueBySlabPosition<EValidationMessageID>(EValidationMessageID.ERR_DmYHC_CU, EValidationMessageID.ERR_DmYHC_CO);
                this.Add(EValidationType.Error, EValidationMessageID.ERR_DmYHC, "Slab.DmY", "Slab.h", ValueRangeRessource.IsGreaterThan + " Slab.h - " + property1);
                this.Add(EValidationType.Error, property2, "Slab.DmY", property1, ValueRangeRessource.IsGreaterThan + " Slab.h - " + property1);
                this.Remove(property3);
            }
            else
            {
                this.Remove(EValidationMessageID.ERR_DmYHC);
                this.Remove(EValidationMessageID.ERR_DmYHC_CO);
                this.Remove(EValidationMessageID.ERR_DmYHC_CU);
            }
        }

        /// <summary>
        /// The second field name is Slab.dm when dm &gt;= DmY and Slab.DmY otherwise, so ties point
        /// to dm.
        /// </summary>
        private void setMessageSIA262cPilz()
        {
            if (this.checkSIA262cPilz(this.Position))
            {
                double mm1 = this.Position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit);
                double mm2 = this.Position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit);
                this.Remove(EValidationMessageID.ERR_SIA262_cPilz);
                // The limit is only a warning when the PlusService exists, is enabled, and the
                // shear head is marked to ignore this limit; a missing service counts as disabled.
                if (this.PlusService != null && this.PlusService.Enabled && this.Position.StealShearHead.IsLimitcPilzIgnored)
                    this.Add(EValidationType.Warning, EValidationMessageID.ERR_SIA262_cPilz, "SteelShearHead.c", mm1 >= mm2 ? "Slab.dm" : "Slab.DmY", string.Format(DepencyRessource.TheConcreteCoverOfTheEuropilzMayNotBeGreaterThan16Dm));
                else
                    this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_cPilz, "SteelShearHead.c", mm1 >= mm2 ? "Slab.dm" : "Slab.DmY", string.Format(DepencyRessource.TheConcreteCoverOfTheEuropilzMayNotBeGreaterThan16Dm));
            }
            else
                this.Remove(EValidationMessageID.ERR_SIA262_cPilz);
        }

        /// <summary>
        /// Flags when dm minus the penetration depth is below 120 mm, with 119.999 letting exactly
        /// 120 pass. Example: dm=250 and depth=140 gives 110, so it is flagged. The DmY check only
        /// runs when the base reports dm as split; otherwise its message is cleared.
        /// </summary>
        protected override void setMessageDmHa120()
        {
            if (this.Position.Geometry.Slab.dm.get_Value(Linear.mm) - this.Position.Geometry.Column.get_PenetrationDepth(Linear.mm) < 119.999)
                this.Add(EValidationType.Error, EValidationMessageID.ERR_DmHa120, "Slab.dm", "Column.PenetrationDepth", string.Format("{0} - {1} {2} {3}", "Slab.dm", "Column.PenetrationDepth", ValueRangeRessource.IsLowerThan, "120 mm"));
            else
                this.Remove(EValidationMessageID.ERR_DmHa120);
            if (this.DmIsSplitted() && this.Position.Geometry.Slab.DmY.get_Value(Linear.mm) - this.Position.Geometry.Column.get_PenetrationDepth(Linear.mm) < 119.999)
                this.Add(EValidationType.Error, EValidationMessageID.ERR_DmHa120_Y, "Slab.DmY", "Column.PenetrationDepth", string.Format("{0} - {1} {2} {3}", "Slab.DmY", "Column.PenetrationDepth", ValueRangeRessource.IsLowerThan, "120 mm"));
            else
                this.Remove(EValidationMessageID.ERR_DmHa120_Y);
        }

        /// <summary>
        /// Only SIA 262 design codes with a steel shear head arrangement are checked. Flags when
        /// the head value exceeds one sixth of the larger effective depth. Example: dm=240, DmY=210
        /// gives a limit of 40, so a value of 45 is flagged.
        /// </summary>
        protected virtual bool checkSIA262cPilz(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            if (!(s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")))
                return false;
            if (this.Position.Arrangement.Art != HDBArt.e_IsSteelShearHead)
                return false;
            double mm1 = position.StealShearHead[MeasurementService.MainLinearUnit];
            double mm2 = position.Geometry.Slab.dm.get_Value(MeasurementService.MainLinearUnit);
            double mm3 = position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit);
            return mm1 > Math.Max(mm2, mm3) / 6.0;
        }

        /// <summary>
        /// Both field references are empty, so this message is tied to no input field. An enabled
        /// PlusService lowers it to a warning.
        /// </summary>
        private void setMessageSIA262IsOpiningInsideSteelShearHead()
        {
            if (this.checkSIA262IsOpiningInsideSteelShearHead(this.Position))
            {
                this.Remove(EValidationMessageID.ERR_SIA26_OpiningInsideSteelShearHead);
                if (this.PlusService != null && this.PlusService.Enabled)
                    this.Add(EValidationType.Warning, EValidationMessageID.ERR_SIA26_OpiningInsideSteelShearHead, string.Empty, string.Empty, DepencyRessource.SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfDALNONOSwissAGInfoDalnonoCh);
                else
                    this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA26_OpiningInsideSteelShearHead, string.Empty, string.Empty, DepencyRessource.SpecialConstructionOpeningInSteelshearheadAvailableSpecialConstructionNecessaryPleaseContactTheTechnicalOfficeStaffOfDALNONOSwissAGInfoDalnonoCh);
            }
            else
                this.Remove(EValidationMessageID.ERR_SIA26_OpiningInsideSteelShearHead);
        }

        /// <summary>
        /// Requires an SIA 262 design code, the e_IsTopsy arrangement and an opening flagged inside
        /// the steel shear head.
        /// </summary>
        protected virtual bool checkSIA262IsOpiningInsideSteelShearHead(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            return (s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")) && (this.Position.Arrangement.Art == HDBArt.e_IsTopsy && this.Position.StealShearHead.IsOpeningInside);
        }

        /// <summary>
        /// Flags DmY that reaches or exceeds h minus the cover chosen by slab position, with no
        /// tolerance. Example: h=250 and cover 30 gives 220, so DmY=220 is flagged.
        /// </summary>
        protected virtual bool checkDmYHC(HDBPosition position)
        {
            double mm = position.Geometry.Slab.DmY.get_Value(MeasurementService.MainLinearUnit);
            double num = position.Geometry.Slab.h.get_Value(MeasurementService.MainLinearUnit);
            double DmYHCValue = position.GetValueBySlabPosition<IMeasurementProperty<Linear>>(position.GetCo(), position.GetCu()).get_Value(MeasurementService.MainLinearUnit);
            return mm >= num - DmYHCValue;
        }

        public ValidationKernel(IApplicationService applicationService) : base(applicationService)
        {
        }

        /// <summary>
        /// The PLUS version; while it is enabled, the steel shear head limits are only warned about.
        /// </summary>
        protected IPlusService PlusService { get; set; }

        /// <summary>
        /// Re-resolves PlusService every time the container changes. A null container leaves
        /// PlusService null, and the severity checks above treat that as disabled.
        /// </summary>
        protected override void OnServiceContainerChanged(IApplicationService serviceContainer)
        {
            base.OnServiceContainerChanged(serviceContainer);
            PlusService = serviceContainer?.GetService<IPlusService>();
        }

        /// <summary>
        /// Static-load counterpart of setMessageSIA262keDynamic with the same 0.5 warning and 1.0
        /// error bounds. LoadIncreasePercent is formatted with "0.0##".
        /// </summary>
        private void setMessageSIA262ke()
        {
            if (this.checkSIA262keLT_05(this.Position))
                this.Add(EValidationType.Warning, EValidationMessageID.WAR_SIA262_ke, "StaticLoad.LoadIncreasePercent", "", this.Position.Loads.StaticLoad.LoadIncreasePercent.ToString("0.0##") + " " + ValueRangeRessource.IsLowerThan + " " + 0.5.ToString("0.0") + ".");
            else
                this.Remove(EValidationMessageID.WAR_SIA262_ke);
            if (this.checkSIA262keGT_1(this.Position))
                this.Add(EValidationType.Error, EValidationMessageID.ERR_SIA262_ke, "StaticLoad.LoadIncreasePercent", "", this.Position.Loads.StaticLoad.LoadIncreasePercent.ToString("0.0##") + " " + ValueRangeRessource.IsGreaterThan + " " + 1.0.ToString("0.0") + ".");
            else
                this.Remove(EValidationMessageID.ERR_SIA262_ke);
        }

        /// <summary>
        /// Uses the same 0.4999999 threshold so exactly 0.5 is accepted.
        /// </summary>
        protected virtual bool checkSIA262keLT_05(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            return (s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")) && this.Position.Loads.StaticLoad.LoadIncreasePercent < 0.4999999;
        }

        /// <summary>
        /// Uses the same 1.0000001 threshold so exactly 1.0 is accepted.
        /// </summary>
        protected virtual bool checkSIA262keGT_1(HDBPosition position)
        {
            string s = this.Position.Common.DesignCode;
            return (s == "SIA 262" || s == "SIA 262 03" || (s == "SIA 262:2013" || s == "SIA 262:2013 03")) && this.Position.Loads.StaticLoad.LoadIncreasePercent > 1.0000001;
        }
    }
}
