/*
 * Computes validation messages for one punching-shear position held in Position and keeps them in
 * the message list of AValidationKernelBase through Add and Remove. Each check pairs a predicate
 * (check…) that reads geometry, loads and the design code with a setter (setMessage…) that adds
 * the message when the predicate holds and removes the same ID when it does not, so rerunning a
 * setter always leaves its messages up to date. OnPropertyChanged drives one pass: it runs the
 * value-range check for the changed property, then every action from getAllCheckings, then raises
 * the list-changed notification. Limits depend on Position.Common.UnitCase and on the design-code
 * string, and lengths are read in MeasurementService.MainLinearUnit unless the code asks for
 * millimetres. The services and the value-range controller are set by the constructor and by
 * OnServiceContainerChanged.
 */
#region Usings

using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Validation.Ressource;
using SellaVia.Common;
using SellaVia.Math;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using ASFrame.Extensions;
using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;

#endregion

namespace SOLRITO.Validation.Default
{
    /// <summary>
    /// Kernel whose checks are mostly protected virtual, so a derived kernel can replace a
    /// predicate or a limit while the setter, message ID and wording stay the same. The shared
    /// state is Position, read from the base class, and the four service members below. A null
    /// Position or MeasurementService makes the checks throw.
    /// </summary>
    internal class ValidationKernel : AValidationKernelBase
    {
        #region ProtectedMethodsVEd

        /// <summary>
        /// Flags a negative dynamic VEdMax. The message has no second property, so string.Empty is
        /// passed for it.
        /// </summary>
        protected void setMessagesVEdMax()
        {
            if (checkVEdMax(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VEdMax_positive,
                                               "DynamicLoads.VEdMax",
                                               string.Empty,
                                               "DynamicLoads.VEdMax" + ValueRangeRessource.IsLowerThan + "0.");
            else
                Remove(EValidationMessageID.ERR_VEdMax_positive);
        }

        /// <summary>
        /// Relates the dynamic maximum to the static design value. The error is tied to both
        /// DynamicLoads.VEdMax and StaticLoad.VEd, so both properties carry it.
        /// </summary>
        protected void setMessagesVEdMaxGreaterVEd()
        {
            if (checkVEdMaxGreaterVEd(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VEdMax_Greater_VEd,
                                               "DynamicLoads.VEdMax",
                                               "StaticLoad.VEd",
                                               "DynamicLoads.VEdMax " + ValueRangeRessource.IsGreaterThan + " StaticLoad.VEd.");
            else
                Remove(EValidationMessageID.ERR_VEdMax_Greater_VEd);
        }

        /// <summary>
        /// Keeps the dynamic range ordered: the error is raised when VEdMin exceeds VEdMax and
        /// removed as soon as the order is restored.
        /// </summary>
        protected void setMessagesVEdMinGreaterVEdMax()
        {
            if (checkVEdMinGreaterVEdMax(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VEdMin_Greater_VEdMax,
                                               "DynamicLoads.VEdMin",
                                               "DynamicLoads.VEdMax",
                                               "DynamicLoads.VEdMin " + ValueRangeRessource.IsGreaterThan + " DynamicLoads.VEdMax.");
            else
                Remove(EValidationMessageID.ERR_VEdMin_Greater_VEdMax);
        }

        protected void setMessagesVEdMin()
        {
            if (checkVEdMin(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VEdMin_positive,
                                               "DynamicLoads.VEdMin",
                                               string.Empty,
                                               "DynamicLoads.VEdMin" + ValueRangeRessource.IsLowerThan + "0.");
            else
                Remove(EValidationMessageID.ERR_VEdMin_positive);
        }

        /// <summary>
        /// Every load check reads values in MeasurementService.PointloadUnit, so all compared loads
        /// are in the same unit. Zero is allowed; only values strictly below 0 are flagged.
        /// </summary>
        protected virtual bool checkVEdMax(HDBPosition position)
        {
            var name = string.Empty;
            return position.Loads.DynamicLoad.get_VEdMax(MeasurementService.PointloadUnit) < 0;
        }

        /// <summary>
        /// Strict comparison: VEdMax equal to the static VEd passes. For example VEdMax 310 and VEd
        /// 300 gives an error, and 300 and 300 does not.
        /// </summary>
        protected virtual bool checkVEdMaxGreaterVEd(HDBPosition position)
        {
            var dynVEdMax = position.Loads.DynamicLoad.get_VEdMax(MeasurementService.PointloadUnit);
            var staticVEd = position.Loads.StaticLoad.get_VEd(MeasurementService.PointloadUnit);
            return dynVEdMax > staticVEd;
        }

        /// <summary>
        /// The difference is compared with double.Epsilon, the smallest positive double, so any
        /// VEdMin truly larger than VEdMax counts. For example VEdMin 120 and VEdMax 100 gives 20
        /// &gt; ε, an error. Equal values give 0 and pass.
        /// </summary>
        protected virtual bool checkVEdMinGreaterVEdMax(HDBPosition position)
        {
            var dynVEdMax = position.Loads.DynamicLoad.get_VEdMax(MeasurementService.PointloadUnit);
            return position.Loads.DynamicLoad.get_VEdMin(MeasurementService.PointloadUnit) - dynVEdMax > double.Epsilon;
        }

        protected virtual bool checkVEdMin(HDBPosition position)
        {
            var name = string.Empty;
            return position.Loads.DynamicLoad.get_VEdMin(MeasurementService.PointloadUnit) < 0;
        }

        #endregion ProtectedMethodsVEd

        #region ProtectedMethodsStaticLoad

        /// <summary>
        /// The display name for StaticLoad.VEd comes from the IVarNameService when the container
        /// offers one; otherwise the literal "VEd" is used in the text.
        /// </summary>
        protected void setMessagesVEd()
        {
            if (checkVEd(Position))
            {
                var varName = (ServiceContainer.GetService<IVarNameService>() != null) ? ServiceContainer.GetService<IVarNameService>()["StaticLoad.VEd"].ToString() : "VEd";
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VEd_positive,
                                               "StaticLoad.VEd",
                                               string.Empty,
                                               varName + " " + ValueRangeRessource.IsLowerThan + " 0");
            }
            else
                Remove(EValidationMessageID.ERR_VEd_positive);
        }

        /// <summary>
        /// Builds "VEd &lt; VEd,E" style text from two looked-up display names, with "VEd" and
        /// "VEd,E" as fallbacks when no IVarNameService is registered. The error is attached to
        /// StaticLoad.VEd and StaticLoad.PunchingShearforceEarthquake.
        /// </summary>
        protected void setMessagesVdE_Greater_Vd()
        {
            if (checkVd_Greater_Vd(Position))
            {
                var varName = (ServiceContainer.GetService<IVarNameService>() != null) ? ServiceContainer.GetService<IVarNameService>()["StaticLoad.VEd"].ToString() : "VEd";
                var varNameVd = (ServiceContainer.GetService<IVarNameService>() != null) ? ServiceContainer.GetService<IVarNameService>()["StaticLoad.PunchingShearforceEarthquake"].ToString() : "VEd,E";
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_VdE_Greater_Vd,
                                               "StaticLoad.VEd",
                                               "StaticLoad.PunchingShearforceEarthquake",
                                               string.Format("{0} {1} {2}", varName, ValueRangeRessource.IsLowerThan, varNameVd));
            }
            else
                Remove(EValidationMessageID.ERR_VdE_Greater_Vd);
        }

        protected virtual bool checkVEd(HDBPosition position)
        {
            return position.Loads.StaticLoad.get_VEd(MeasurementService.PointloadUnit) < 0;
        }

        /// <summary>
        /// Only loads marked IsLoadDin4149 are compared; for all others the check is false, so the
        /// message is removed. The earthquake force is read through its unit indexer and the static
        /// VEd through get_VEd, both in the point-load unit, and the error holds when the static
        /// value is strictly smaller.
        /// </summary>
        protected virtual bool checkVd_Greater_Vd(HDBPosition position)
        {
            if (!position.Loads.StaticLoad.IsLoadDin4149)
                return false;

            var staticVEd = position.Loads.StaticLoad.get_VEd(MeasurementService.PointloadUnit);
            var earthquakeVEd = position.Loads.StaticLoad.PunchingShearforceEarthquake[MeasurementService.PointloadUnit];
            return staticVEd < earthquakeVEd;
        }

        #endregion ProtectedMethodsStaticLoad

        #region ProtectedMethodsDm
        /// <summary>
        /// When the check holds, the position-specific pair is chosen by GetValueBySlabPosition.
        /// The property is "Slab.co" or "Slab.cu", the message to add is ERR_DmHC_CO or
        /// ERR_DmHC_CU, and the opposite one is removed. This leaves exactly one of the two beside
        /// the general ERR_DmHC. When the check fails, all three IDs are removed.
        /// </summary>
        protected void setMessagesDmHC()
        {
            if (checkDmHC(Position))
            {
                // The same GetValueBySlabPosition choice is made in checkDmHC, so the property
                // named in the text is the cover that was actually compared.
                var co = Position.GetValueBySlabPosition("Slab.co", "Slab.cu");

                var message = Position.GetValueBySlabPosition(
                                            EValidationMessageID.ERR_DmHC_CO,
                                            EValidationMessageID.ERR_DmHC_CU);

                var otherMessage = Position.GetValueBySlabPosition(
                                            EValidationMessageID.ERR_DmHC_CU,
                                            EValidationMessageID.ERR_DmHC_CO
                                            );

                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DmHC,
                                               "Slab.dm",
                                               "Slab.h",
                                               ValueRangeRessource.IsGreaterThan + " Slab.h - " + co);

                Add(EValidationType.Error,
                                               message,
                                               "Slab.dm",
                                               co,
                                               ValueRangeRessource.IsGreaterThan + " Slab.h - " + co);

                Remove(otherMessage);
            }
            else
            {
                Remove(EValidationMessageID.ERR_DmHC);
                Remove(EValidationMessageID.ERR_DmHC_CO);
                Remove(EValidationMessageID.ERR_DmHC_CU);
            }
        }

        /// <summary>
        /// Both comparisons are in millimetres and strict. For example h = 250 mm gives a limit of
        /// 125 mm, so dm = 120 mm is flagged and dm = 125 mm is not.
        /// </summary>
        protected void setMessageDmMin50PercentHeight()
        {
            // Compare properties
            var name = string.Empty;

            if (Position.Geometry.Slab.dm[Linear.mm] < Position.Geometry.Slab.h[Linear.mm] * 0.5)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Dm50PH,
                                               "Slab.dm",
                                               "Slab.h",
                                               ValueRangeRessource.IsLowerThan + " Slab.h / 2");
            else
                Remove(EValidationMessageID.ERR_Dm50PH);

            // DmY is checked only when the design-code string contains "SIA" (see DmIsSplitted).
            // For any other code the Y message is removed even if DmY is small.
            if (DmIsSplitted() && Position.Geometry.Slab.DmY[Linear.mm] < Position.Geometry.Slab.h[Linear.mm] * 0.5)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Dm50PH_Y,
                                               "Slab.DmY",
                                               "Slab.h",
                                               ValueRangeRessource.IsLowerThan + " Slab.h / 2");
            else
                Remove(EValidationMessageID.ERR_Dm50PH_Y);
        }

        /// <summary>
        /// The base kernel raises neither message and only removes both IDs, so stale entries
        /// disappear. A derived kernel can override this to add them.
        /// </summary>
        protected virtual void setMessageDmHa120()
        {
            Remove(EValidationMessageID.ERR_DmHa120);
            Remove(EValidationMessageID.ERR_DmHa120_Y);
        }

        /// <summary>
        /// The text names a 30 mm bound, matching the millimetre limit in
        /// checkMinConcreteCoverUpForSolritoZ.
        /// </summary>
        protected virtual void setMessageMinConcreteCoverUpForSolritoZ()
        {
            if (checkMinConcreteCoverUpForSolritoZ(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Hdbz_MinConcreteCoverUp,
                                               "Slab.co",
                                               string.Empty,
                                               ValueRangeRessource.IsLowerThan + " 30 mm.");
            else
                Remove(EValidationMessageID.ERR_Hdbz_MinConcreteCoverUp);
        }

        protected virtual void setMessageMinConcreteCoverBottomForSolritoZ()
        {
            if (checkMinConcreteCoverBottomForSolritoZ(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Hdbz_MinConcreteCoverBottom,
                                               "Slab.cu",
                                               string.Empty,
                                               ValueRangeRessource.IsLowerThan + " 30 mm.");
            else
                Remove(EValidationMessageID.ERR_Hdbz_MinConcreteCoverBottom);
        }

        /// <summary>
        /// The text names 55 mm, matching the upper bound of checkMaxConcreteCoverUpForSolritoZ.
        /// The Bottom variants below do the same for Slab.cu.
        /// </summary>
        protected virtual void setMessageMaxConcreteCoverUpForSolritoZ()
        {
            if (checkMaxConcreteCoverUpForSolritoZ(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Hdbz_MaxConcreteCoverUp,
                                               "Slab.co",
                                               string.Empty,
                                               ValueRangeRessource.IsGreaterThan + " 55 mm.");
            else
                Remove(EValidationMessageID.ERR_Hdbz_MaxConcreteCoverUp);
        }

        protected virtual void setMessageMaxConcreteCoverBottomForSolritoZ()
        {
            if (checkMaxConcreteCoverBottomForSolritoZ(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_Hdbz_MaxConcreteCoverBottom,
                                               "Slab.cu",
                                               string.Empty,
                                               ValueRangeRessource.IsGreaterThan + " 55 mm.");
            else
                Remove(EValidationMessageID.ERR_Hdbz_MaxConcreteCoverBottom);
        }
        #endregion ProtectedMethodsDm

        #region Complete

        /// <summary>
        /// A Note, not an Error: it suggests an alternative unit. Its text comes entirely from the
        /// resource, with no property attached.
        /// </summary>
        protected void setMessageCompleteElements()
        {
            if(checkCompleteElements(Position))
                Add(EValidationType.Note,
                    EValidationMessageID.MSG_CompleteElements,
                    string.Empty,
                    string.Empty,
                    ValueRangeRessource.CostEfficientSolutionPossibleWithACombinationOfSOLRITO23WayUnitsAsAnAlternativeForTheSOLRITOCompleteUnit);
            else
                Remove(EValidationMessageID.MSG_CompleteElements);
        }

        #endregion Complete

        #region Dm

        /// <summary>
        /// Reads the static height, the slab height and the cover on the relevant side, all in
        /// MainLinearUnit. Compared with &gt;=, so equality is already an error. For example h =
        /// 250, co = 30 and hStatic = 220 gives 220 &gt;= 220, flagged.
        /// </summary>
        protected virtual bool checkDmHC(HDBPosition position)
        {
            var name = string.Empty;
            double hStatic = position.GetStaticHeightX()[MeasurementService.MainLinearUnit];
            double h = position.GetHeight()[MeasurementService.MainLinearUnit];
            double co = position.GetValueBySlabPosition(position.GetCo(), position.GetCu())[MeasurementService.MainLinearUnit];
            return hStatic >= h - co;
        }

        /// <summary>
        /// Without the split the rule is dm &lt; h/2. With the split (SIA codes) both dm and DmY
        /// must fall below h/2 before it returns true. The variable names fetched from
        /// IVarNameService are not used in the result.
        /// </summary>
        protected virtual bool checkDmMin50PercentHeight(HDBPosition position)
        {
            var DmName = ServiceContainer.GetService<IVarNameService>()["Slab.dm"];
            var DmYName = ServiceContainer.GetService<IVarNameService>()["Slab.DmY"];

            return !DmIsSplitted()
                        ? position.Geometry.Slab.dm[Linear.mm] < position.Geometry.Slab.h[Linear.mm] * 0.5
                        : position.Geometry.Slab.dm[Linear.mm] < position.Geometry.Slab.h[Linear.mm] * 0.5 &&
                            position.Geometry.Slab.DmY[Linear.mm] < position.Geometry.Slab.h[Linear.mm] * 0.5;
        }

        /// <summary>
        /// Applies only to the Z arrangement (Arrangement.Art == HDBArt.HDBZ). The 0.001 mm
        /// tolerance keeps a cover of exactly 30 mm from being flagged, for example after unit
        /// conversion gives 29.9995.
        /// </summary>
        protected virtual bool checkMinConcreteCoverUpForSolritoZ(HDBPosition position)
        {
            var isSolritoZ = position.Arrangement.Art == HDBArt.HDBZ;
            var co = position.GetCo()[Linear.mm] < 30 - 0.001;
            return isSolritoZ && co;
        }

        protected virtual bool checkMinConcreteCoverBottomForSolritoZ(HDBPosition position)
        {
            var isSolritoZ = position.Arrangement.Art == HDBArt.HDBZ;
            var cu = position.GetCu()[Linear.mm] < 30 - 0.001;
            return isSolritoZ && cu;
        }

        /// <summary>
        /// Upper bound with the same tolerance: a cover up to 55.001 mm passes, 55.01 mm is
        /// flagged.
        /// </summary>
        protected virtual bool checkMaxConcreteCoverUpForSolritoZ(HDBPosition position)
        {
            var isSolritoZ = position.Arrangement.Art == HDBArt.HDBZ;
            var co = position.GetCo()[Linear.mm] > 55 + 0.001; ;
            return isSolritoZ && co;
        }

        protected virtual bool checkMaxConcreteCoverBottomForSolritoZ(HDBPosition position)
        {
            var isSolritoZ = position.Arrangement.Art == HDBArt.HDBZ;
            var cu = position.GetCu()[Linear.mm] > 55 + 0.001;
            return isSolritoZ && cu;
        }
        #endregion Dm

        #region Complete

        protected virtual bool checkCompleteElements(HDBPosition position)
        {
            // The advice is given only when the design code offers the HDB2er3er element type, the
            // slab is solid or ribbed, and the HDBcomplete unit is chosen.
            if (DesignCodeService != null && (DesignCodeService.Code as DesignCode).ElementTypes.Contains(HDBArt.HDB2er3er))
            {
                if (position.Geometry.Slab.SlabType == SlabTyp.SolidSlab || position.Geometry.Slab.SlabType == SlabTyp.Rib)
                {
                    return position.Arrangement.Art == HDBArt.HDBcomplete;
                }
            }

            return false;
        }

        #endregion Complete

        #region DetailMessages

        /// <summary>
        /// The text shows the computed limit and its factor. For example factor 2 and a = 300 give
        /// "&gt; 600 (2.0 * Column.a)", using the formats "0.##" and "0.0#". When the design code
        /// is not listed in getBgreaterFactorA, factor is NaN, but the check is then false, so the
        /// NaN text is never added.
        /// </summary>
        private void setMessageBgreaterFactorA()
        {
            bool isError = checkBgreaterFactorA(Position);
            double factor = getBgreaterFactorA(Position.Common.UnitCase);
            double a = Position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);

            if (isError)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_BgreaterA,
                                               "Column.b",
                                               "Column.a",
                                               ValueRangeRessource.IsGreaterThan + " " + (factor * a).ToString("0.##") + " (" + factor.ToString("0.0#") + " * Column.a)");
            else
                Remove(EValidationMessageID.ERR_BgreaterA);
        }

        private void setMessageAgreaterFactorB()
        {
            bool isError = checkAgreaterFactorB(Position);
            double factor = getAgreaterFactorB(Position.Common.UnitCase);
            // The Column indexer yields dimension b, the same way checkAgreaterFactorB reads b.
            double b = Position.Geometry.Column[MeasurementService.MainLinearUnit];

            if (isError)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_AgreaterB,
                                               "Column.a",
                                               "Column.b",
                                               ValueRangeRessource.IsGreaterThan + " " + (factor * b).ToString("0.##") + " (" + factor.ToString("0.0#") + " * Column.b)");
            else
                Remove(EValidationMessageID.ERR_AgreaterB);
        }

        /// <summary>
        /// The text shows only the factor from getDFactorRound, for example "&gt; Slab.dm * 3.5"
        /// for unit cases 5 to 7.
        /// </summary>
        private void setMessageAgreaterD()
        {
            bool isError = checkAgreaterD(Position);
            double factor = getDFactorRound(Position.Common.UnitCase);

            if (isError)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_ABgreaterD,
                                               "Column.a",
                                               "Slab.dm",
                                               ValueRangeRessource.IsGreaterThan + " Slab.dm * " + factor.ToString("0.0#"));
            else
                Remove(EValidationMessageID.ERR_ABgreaterD);
        }

        /// <summary>
        /// Dispatches on the unit case because each case ties the spread-of-influence limit to a
        /// different column side: A for cases 3 and 8, B for cases 2 and 9, either for case 4. Each
        /// branch removes the message of the side it does not use, so switching unit case clears
        /// stale entries. The default case removes both.
        /// </summary>
        protected virtual void setMessageDgreaterSpreadOfInfluence()
        {
            EResultSpreadOfInfluence result = checkDgreaterSpreadOfInfluence(Position);
            string designCode;

            switch (Position.Common.UnitCase)
            {
                case 2:
                    Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                    if (result == EResultSpreadOfInfluence.NoError)
                        Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    else
                        Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_B,
                                               "Column.b",
                                               "Slab.dm",
                                               getMaxDOnSpreadOfInfluenceText(Position, result));
                    break;

                case 3:
                    if (result == EResultSpreadOfInfluence.NoError)
                        Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                    else
                        Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_A,
                                               "Column.a",
                                               "Slab.dm",
                                               getMaxDOnSpreadOfInfluenceText(Position, result));

                    Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    break;

                case 4:
                    {
                        double maxA;
                        double maxB;
                        getMaxSpreadOfInfluenceDINCase4(Position, out maxA, out maxB);

                        // {0} is the other column side and {1} the limit from
                        // getMaxSpreadOfInfluenceDINCase4. Both placeholders are filled by
                        // string.Format below.
                        string format = ValueRangeRessource.IsGreaterThan + " {1} ((6.0 * Slab.dm - [Min(Column.{0}, 3.0 * Slab.dm)]))";

                        switch (result)
                        {
                            case EResultSpreadOfInfluence.NoError:
                                Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                                Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                                break;

                            // Case4A alone: only side a exceeds its limit maxA, so the B message
                            // is removed and A is added with "b" as the other side in the formula.
                            case EResultSpreadOfInfluence.Case4A:
                                Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_A,
                                               "Column.a",
                                               "Slab.dm",
                                               string.Format(format, "b", maxA));
                                break;

                            case EResultSpreadOfInfluence.Case4B:
                                Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_B,
                                               "Column.b",
                                               "Slab.dm",
                                               string.Format(format, "a", maxB));
                                break;

                            // Dm28 is raised here by the codes that compare the larger side
                            // against 2.8 * dm. The message goes to whichever of Column.a or
                            // Column.b is larger (b when they are equal), and the other side's
                            // message is removed.
                            case EResultSpreadOfInfluence.Dm28:
                                {
                                    bool isA = getMaxSpreadOfInfluencePropertyCase4(Position) == "Column.a";
                                    Remove(isA ? EValidationMessageID.ERR_DgreaterSOI_B : EValidationMessageID.ERR_DgreaterSOI_A);
                                    Add(EValidationType.Error,
                                               isA ? EValidationMessageID.ERR_DgreaterSOI_A : EValidationMessageID.ERR_DgreaterSOI_B,
                                               getMaxSpreadOfInfluencePropertyCase4(Position),
                                               "Slab.dm",
                                               getMaxDOnSpreadOfInfluenceText(Position, result));
                                }
                                break;

                            // Both flags set (0x81 | 0x82 = 0x83): both messages are added, each
                            // with its own limit.
                            case EResultSpreadOfInfluence.Case4A | EResultSpreadOfInfluence.Case4B:
                                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_A,
                                               "Column.a",
                                               "Slab.dm",
                                               string.Format(format, "b", maxA));
                                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_B,
                                               "Column.b",
                                               "Slab.dm",
                                               string.Format(format, "a", maxB));
                                break;
                        }
                    }
                    break;

                // Unit case 8 uses side a. For SIA codes the second property becomes Slab.DmY when
                // DmY is larger than dm, matching the 1.5 * max(dm, DmY) limit that produced the
                // result.
                case 8:
                    if (result == EResultSpreadOfInfluence.NoError)
                    {
                        Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                    }
                    else
                    {
                        string dmProperty = "Slab.dm";
                        designCode = Position.Common.DesignCode;
                        if (designCode == "SIA 262" || designCode == "SIA 262 03" || designCode == "SIA 262:2013" || designCode == "SIA 262:2013 03")
                        {
                            if (Position.Geometry.Slab.dm[MeasurementService.MainLinearUnit] < Position.Geometry.Slab.DmY[MeasurementService.MainLinearUnit])
                                dmProperty = "Slab.DmY";
                        }

                        Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_A,
                                               "Column.a",
                                               dmProperty,
                                               getMaxDOnSpreadOfInfluenceText(Position, result));
                    }

                    Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    break;

                // Mirror of case 8 for side b. ERR_DgreaterSOI_A is removed first, whatever the
                // result.
                case 9:
                    Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                    if (result == EResultSpreadOfInfluence.NoError)
                    {
                        Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    }
                    else
                    {
                        string dmProperty = "Slab.dm";
                        designCode = Position.Common.DesignCode;
                        if (designCode == "SIA 262" || designCode == "SIA 262 03" || designCode == "SIA 262:2013" || designCode == "SIA 262:2013 03")
                        {
                            if (Position.Geometry.Slab.dm[MeasurementService.MainLinearUnit] < Position.Geometry.Slab.DmY[MeasurementService.MainLinearUnit])
                                dmProperty = "Slab.DmY";
                        }

                        Add(EValidationType.Error,
                                               EValidationMessageID.ERR_DgreaterSOI_B,
                                               "Column.b",
                                               dmProperty,
                                               getMaxDOnSpreadOfInfluenceText(Position, result));
                    }
                    break;

                default:
                    Remove(EValidationMessageID.ERR_DgreaterSOI_A);
                    Remove(EValidationMessageID.ERR_DgreaterSOI_B);
                    break;
            }
        }

        /// <summary>
        /// The factor is read even when no message is added. For example unit case 3 gives "3" in
        /// the text "... 3 x Slab.dm!".
        /// </summary>
        protected virtual void setMessageSIA262AtoDM()
        {
            int factor = getSIADmAFactor(Position);

            if (checkSIA262AtoDM(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_SIA262_AtoDM,
                                               "Column.a",
                                               "Slab.dm",
                                               string.Format(DepencyRessource.TheMaximumColumnDimensionShouldNotExceed, factor.ToString(), " x Slab.dm!"));
            else
                Remove(EValidationMessageID.ERR_SIA262_AtoDM);
        }

        /// <summary>
        /// Same as the A version, but with getSIADmBFactor, which differs only for unit case 9 (3
        /// instead of 6).
        /// </summary>
        protected virtual void setMessageSIA262BtoDM()
        {
            int factor = getSIADmBFactor(Position);

            if (checkSIA262BtoDM(Position))
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_SIA262_BtoDM,
                                               "Column.b",
                                               "Slab.dm",
                                               string.Format(DepencyRessource.TheMaximumColumnDimensionShouldNotExceed, factor.ToString(), " x Slab.dm!"));
            else
                Remove(EValidationMessageID.ERR_SIA262_BtoDM);
        }

        /// <summary>
        /// A Note, not an Error. The factor in the text is 3 for "DIN 1045-1" and 6 otherwise, the
        /// same factor checkEdgeDistanceC compares against.
        /// </summary>
        private void setMessageEdgeDistanceC()
        {
            if (checkEdgeDistanceC(Position))
                Add(EValidationType.Note,
                                               EValidationMessageID.HNT_EdgeDistanceC,
                                               "Column.c",
                                               "Slab.dm",
                                               DepencyRessource.TheEdgeDistance + " Column.c " + DepencyRessource.IsLargerThan + " " + getEdgeDistanceFactor().ToString() + " x Slab.dm.");
            else
                Remove(EValidationMessageID.HNT_EdgeDistanceC);
        }

        private void setMessageEdgeDistanceE()
        {
            if (checkEdgeDistanceE(Position))
                Add(EValidationType.Note,
                                               EValidationMessageID.HNT_EdgeDistanceE,
                                               "Column.e",
                                               "Slab.dm",
                                               DepencyRessource.TheEdgeDistance + " Column.e " + DepencyRessource.IsLargerThan + " " + getEdgeDistanceFactor().ToString() + " x Slab.dm.");
            else
                Remove(EValidationMessageID.HNT_EdgeDistanceE);
        }

        /// <summary>
        /// Collects the indices of all colliding openings and appends them 1-based. For example
        /// hits at indices 0 and 2 give "…1, 3)" when the resource text ends with ": ". The first
        /// index goes straight after ": " and later ones are separated by ", ". A closing ")" is
        /// always appended. The text is built even when nothing collides, but only used when
        /// isInside is true.
        /// </summary>
        private void setMessageOpeningInColumn()
        {
            List<int> indices;
            bool isInside = checkOpeningInColumn(Position, out indices);
            string message = ValueRangeRessource.OpeningCollidesWithTheAreaOfColumnOpening;

            foreach (int index in indices)
            {
                if (message.EndsWith(": "))
                    message += (index + 1).ToString();
                else
                    message = message + ", " + (index + 1).ToString();
            }

            message += ")";

            if (isInside)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_OpeningInsideColumn,
                                               "Column.a",
                                               string.Empty,
                                               message);
            else
                Remove(EValidationMessageID.ERR_OpeningInsideColumn);
        }

        /// <summary>
        /// The shown limit is 44 cm converted to the main linear unit, the same as the 440 mm used
        /// in checkEdgeDistanceParallelGap. Removing first and then adding only on error means the
        /// message always reflects this run. propertyName is Column.c or Column.e, depending on
        /// unit case and lattice-girder direction.
        /// </summary>
        private void setMessageEdgeDistanceParallelGap()
        {
            string propertyName;
            bool isError = checkEdgeDistanceParallelGap(Position, out propertyName);
            string message = string.Format(DepencyRessource.FDBII_EdgeDistanceParallelJoint_Format,
                                           MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(44, Linear.cm)[MeasurementService.MainLinearUnit],
                                           MeasurementService.MainLinearUnit.Symbol);

            Remove(EValidationMessageID.ERR_FDBII_EdgeDistanceParallelGap);

            if (isError)
                Add(EValidationType.Error,
                                               EValidationMessageID.ERR_FDBII_EdgeDistanceParallelGap,
                                               propertyName,
                                               string.Empty,
                                               message);
        }

        #endregion DetailMessages

        #region Detail

        /// <summary>
        /// Needs a PerimeterService and a column whose b side is not a blade column; otherwise
        /// false. Unit cases 5 to 7 are skipped. For example with the EC2/DIN-style codes at unit
        /// case 2: factor 2, a = 300 gives a limit of 600, so b = 650 is flagged. An unlisted
        /// design code gives a NaN factor, and any comparison with NaN is false.
        /// </summary>
        protected virtual bool checkBgreaterFactorA(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            if (PerimeterService != null && !PerimeterService.PerimeterCalculation.bIsBladeColumn)
            {
                if (unitCase >= 5 && unitCase <= 7)
                    return false;

                return b > getBgreaterFactorA(unitCase) * a;
            }

            return false;
        }

        /// <summary>
        /// Mirror check for a against factor × b. It is skipped when a is a blade column and for
        /// unit cases 5 to 8 (one more case than the B check).
        /// </summary>
        protected virtual bool checkAgreaterFactorB(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            if (PerimeterService != null && !PerimeterService.PerimeterCalculation.aIsBladeColumn)
            {
                if (unitCase >= 5 && unitCase <= 8)
                    return false;

                return a > getAgreaterFactorB(unitCase) * b;
            }

            return false;
        }

        /// <summary>
        /// Applies only to unit cases 5 to 7, where getDFactorRound gives 3.5. For example dm = 200
        /// gives a limit of 700, so a = 720 is flagged.
        /// </summary>
        protected virtual bool checkAgreaterD(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double dm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];


            if (unitCase >= 5 && unitCase <= 7)
            {
                return a > getDFactorRound(unitCase) * dm;
            }

            return false;
        }

        /// <summary>
        /// First picks the governing column side v from the unit case; unit cases outside 2, 3, 4,
        /// 8 and 9 return NoError at once. Then the design code selects the rule. Codes that are
        /// not listed fall through to NoError.
        /// </summary>
        protected virtual EResultSpreadOfInfluence checkDgreaterSpreadOfInfluence(HDBPosition position)
        {
            var unitCase = position.Common.UnitCase;
            double dmm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
            double hmm = position.Geometry.Slab.h[MeasurementService.MainLinearUnit];

            double v = 0;
            switch (unitCase)
            {
                case 4:
                    // greater a and b greater
                    v = Math.Max(position.Geometry.Column.get_a(MeasurementService.MainLinearUnit), position.Geometry.Column[MeasurementService.MainLinearUnit]);
                    break;

                case 3:
                case 8:
                    // greater a
                    v = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
                    break;

                case 2:
                case 9:
                    // greater b
                    v = position.Geometry.Column[MeasurementService.MainLinearUnit];
                    break;

                default:
                    return EResultSpreadOfInfluence.NoError;
            }

            // abfrage des tools/income config design code
            switch (Position.Common.DesignCode)
            {
                case "ÖNorm97":
                case "PL": // PL_EC2
                case "CZ":
                case "HUN":
                case "ESP":
                case "BEL":

                    // Flat rule for this group: the chosen side must not exceed 2.8 * dm. For
                    // example dm = 200 gives 560, so v = 600 returns Dm28.
                    if (v > 2.8 * dmm)
                        return EResultSpreadOfInfluence.Dm28;

                    return EResultSpreadOfInfluence.NoError;

                case "SWE":
                    return checkGreaterSpreadOfInfluenceSWE(position);

                // These codes use the DIN/EC2 formulas, which return per-case results such as
                // Case2, Case3, Case4A/B, Dm14 or Case9DINA(OrDM).
                case "ETA":
                case "SOLRITO + DIN 1045-1":
                case "DIN 1045-1":
                case "EC2FRA":
                case "EC2SWE":
                case "ETASWE":
                case "EC2ITA":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":

                    return checkDgreaterSpreadOfInfluenceDINEC2(position);

                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":

                    // SIA limits apply only to unit cases 8 and 9, using the larger of dm and DmY.
                    // For example dm = 200 and DmY = 220 give a limit of 1.5 * 220 = 330.
                    if (unitCase == 8 || unitCase == 9)
                    {
                        double dmYmm = position.Geometry.Slab.DmY[MeasurementService.MainLinearUnit];
                        if (v > 1.5 * Math.Max(dmm, dmYmm))
                        {
                            return EResultSpreadOfInfluence.Dm15;
                        }
                    }

                    return EResultSpreadOfInfluence.NoError;
            }

            return EResultSpreadOfInfluence.NoError;
        }

        /// <summary>
        /// Column sides are rounded to 5 decimals, and cases 2, 3, 8 and 9 allow a 0.001 tolerance
        /// above the limit, so tiny floating-point excesses pass. Case 4 compares without that
        /// tolerance and combines flags, so one or both sides can be reported.
        /// </summary>
        protected virtual EResultSpreadOfInfluence checkDgreaterSpreadOfInfluenceDINEC2(HDBPosition position)
        {
            var unitCase = position.Common.UnitCase;
            var epsilon = 0.001;
            var a = Math.Round(position.Geometry.Column.get_a(MeasurementService.MainLinearUnit), 5);
            var b = Math.Round(position.Geometry.Column[MeasurementService.MainLinearUnit], 5);
            switch (unitCase)
            {
                case 3:
                    // Limit 5.6 * dm − min(b, 2.8 * dm). For example dm = 200 and b = 300 give
                    // 1120 − 300 = 820, so a = 830 returns Case3.
                    if (a > getMaxSpreadOfInfluenceDIN(position) + epsilon)
                        return EResultSpreadOfInfluence.Case3;

                    break;

                case 4:
                    double abDIN;
                    double baDIN;
                    // getMaxSpreadOfInfluenceDINCase4 is used here because
                    // getMaxSpreadOfInfluenceDIN throws for unit case 4. Each side gets its own
                    // limit, with the other side inside the min.
                    getMaxSpreadOfInfluenceDINCase4(position, out abDIN, out baDIN);
                    EResultSpreadOfInfluence result = EResultSpreadOfInfluence.NoError;
                    if (a > abDIN)
                        result |= EResultSpreadOfInfluence.Case4A;

                    if (b > baDIN)
                        result |= EResultSpreadOfInfluence.Case4B;

                    return result;

                case 8:
                    // For unit case 8 the limit is 1.4 * dm, for example 280 when dm = 200.
                    if (a > getMaxSpreadOfInfluenceDIN(position) + epsilon)
                        return EResultSpreadOfInfluence.Dm14;

                    break;

                case 2:
                    if (b > getMaxSpreadOfInfluenceDIN(position) + epsilon)
                        return EResultSpreadOfInfluence.Case2;

                    break;

                case 9:
                    {
                        // Limit (5.6 * dm − min(a, 2.8 * dm)) / 2. When this limit equals a
                        // exactly, the result is Case9DINA and the text names Column.a; otherwise
                        // it is Case9DINAOrDM with the full formula.
                        var vv = getMaxSpreadOfInfluenceDIN(position);
                        if (b > vv + epsilon)
                        {
                            if (vv == a)
                                return EResultSpreadOfInfluence.Case9DINA;

                            return EResultSpreadOfInfluence.Case9DINAOrDM;
                        }
                    }
                    break;
            }

            return EResultSpreadOfInfluence.NoError;
        }

        /// <summary>
        /// Only unit cases 8 and 9 are checked, with values rounded to 5 decimals. The limit is the
        /// smaller of twice the other side and 2.8 * dm: W2 when twice the other side is the
        /// smaller, Dm28 otherwise. The epsilon variable is not part of any comparison.
        /// </summary>
        protected virtual EResultSpreadOfInfluence checkGreaterSpreadOfInfluenceSWE(HDBPosition position)
        {
            var unitCase = position.Common.UnitCase;
            var epsilon = 0.001;
            var dm = Math.Round(position.Geometry.Slab.dm[MeasurementService.MainLinearUnit], 5);
            var a = Math.Round(position.Geometry.Column.get_a(MeasurementService.MainLinearUnit), 5);
            var b = Math.Round(position.Geometry.Column[MeasurementService.MainLinearUnit], 5);
            switch (unitCase)
            {
                case 8:
                    // For example dm = 200 gives 2.8 * dm = 560. With b = 250, 2b = 500 < 560, so
                    // a = 520 returns W2. With b = 300, the limit is 560, and a = 600 returns
                    // Dm28.
                    if (2 * b < 2.8 * dm)
                    {
                        if (a > 2 * b)
                            return EResultSpreadOfInfluence.W2;
                    }
                    else if (a > 2.8 * dm)
                        return EResultSpreadOfInfluence.Dm28;

                    break;

                case 9:
                    if (2 * a < 2.8 * dm)
                    {
                        if (b > 2 * a)
                            return EResultSpreadOfInfluence.W2;
                    }
                    else if (b > 2.8 * dm)
                        return EResultSpreadOfInfluence.Dm28;

                    break;
            }
            return EResultSpreadOfInfluence.NoError;
        }

        /// <summary>
        /// For the listed codes and unit cases 1 to 4 or 9, flags a column perimeter above 11 * dm.
        /// For example dm = 200 gives 2200, so a = b = 600 (perimeter 2400) is true. Any other code
        /// or unit case gives false.
        /// </summary>
        protected virtual bool checkComment10521(HDBPosition position)
        {
            switch (Position.Common.DesignCode)
            {
                case "BEL":
                case "ESP":
                case "HUN":
                case "SWE":
                case "ETA":
                case "BS":
                case "CZ":
                case "PL":
                case "DIN 1045-1":
                case "EC2FRA":
                case "EC2SWE":
                case "ETASWE":
                case "EC2ITA":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ÖNorm97":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":

                    int unitCase = position.Common.UnitCase;
                    if ((unitCase >= 1 && unitCase <= 4) || unitCase == 9) // circle, quad, rect, rect90)
                    {
                        double columnA = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
                        double columnB = position.Geometry.Column[MeasurementService.MainLinearUnit];
                        double slabDm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
                        return ((2 * columnA + 2 * columnB) > 11 * slabDm);
                    }

                    break;
            }

            return false;
        }

        /// <summary>
        /// Only the SIA code strings are checked; any other code returns false. The limit is
        /// getSIADmAFactor × dm, for example 3 × 200 = 600 for unit case 3.
        /// </summary>
        protected virtual bool checkSIA262AtoDM(HDBPosition position)
        {
            double columnA;
            double slabDm;

            switch (Position.Common.DesignCode)
            {
                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":

                    int unitCase = position.Common.UnitCase;
                    columnA = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
                    slabDm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];

                    return columnA > getSIADmAFactor(position) * slabDm;
            }

            return false;
        }

        protected virtual bool checkSIA262BtoDM(HDBPosition position)
        {
            double columnB;
            double slabDm;

            switch (Position.Common.DesignCode)
            {
                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":

                    columnB = position.Geometry.Column[MeasurementService.MainLinearUnit];

                    // for *.UnitCase == 5|6|7 its not [B]
                    int unitCase = Position.Common.UnitCase;
                    // For unit cases 5 to 7 the B side is replaced by 1.0. With factor 4 the check
                    // then becomes 1 > 4 * dm, which holds only when dm is below 0.25 in the main
                    // linear unit.
                    if (unitCase >= 5 && unitCase <= 7)
                        columnB = 1.0;

                    slabDm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];

                    return columnB > getSIADmBFactor(position) * slabDm;
            }

            return false;
        }

        /// <summary>
        /// Edge distance c matters only for unit cases 3, 4 and 7. For example dm = 200 with the
        /// default factor 6 gives a limit of 1200.
        /// </summary>
        protected virtual bool checkEdgeDistanceC(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double c = position.Geometry.Column.get_c(MeasurementService.MainLinearUnit);
            double dm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];

            if (unitCase == 3 || unitCase == 4 || unitCase == 7)
                return c > getEdgeDistanceFactor() * dm;

            return false;
        }

        /// <summary>
        /// Edge distance e is checked for unit cases 2, 4, 6 and 7, against the same factor × dm
        /// limit as c.
        /// </summary>
        protected virtual bool checkEdgeDistanceE(HDBPosition position)
        {
            int unitCase = position.Common.UnitCase;
            double e = position.Geometry.Column.get_e(MeasurementService.MainLinearUnit);
            double dm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];

            switch (unitCase)
            {
                case 2:
                case 4:
                case 6:
                case 7:
                    return e > getEdgeDistanceFactor() * dm;
            }

            return false;
        }

        /// <summary>
        /// Builds an outline of the column for the unit case, shrunk by 10 mm (converted to the
        /// main linear unit), then tests every opening in OpeningsList against it. An opening
        /// counts when its centre (xs, ys) lies inside the outline or, failing that, when its own
        /// outline overlaps the column outline. Indices of hits are returned 0-based. Unit cases
        /// without an outline return false with an empty list.
        /// </summary>
        protected virtual bool checkOpeningInColumn(HDBPosition position, out List<int> indices)
        {
            indices = new List<int>();

            // Converts degrees to radians for the Math.Cos and Math.Sin calls below.
            Func<double, double> fun = (double d) => { return (Math.PI * d) / 180; };

            List<PointD> PolygonColumn = new List<PointD>();
            Column picColumn = position.Geometry.Column;

            double thickness = Linear.mm.ConvertTo(10, MeasurementService.MainLinearUnit);
            switch (position.Common.UnitCase)
            {
                case 1:// Ringförmig
                case 2:// Quadratisch
                case 3:// Rechteckig
                case 4:// Rechteckig 90°
                    {
                        // Unit cases 1 to 4 use an axis-aligned rectangle a × b centred on the
                        // origin. For example a = 400, b = 300 and a 10 mm reduction give corners
                        // at (±195, ±145).
                        double b285 = picColumn.get_a(MeasurementService.MainLinearUnit) - thickness;
                        double b900 = picColumn[MeasurementService.MainLinearUnit] - thickness;
                        PolygonColumn.Add(new PointD(-b285 / 2, -b900 / 2));
                        PolygonColumn.Add(new PointD(b285 / 2, -b900 / 2));
                        PolygonColumn.Add(new PointD(b285 / 2, b900 / 2));
                        PolygonColumn.Add(new PointD(-b285 / 2, b900 / 2));
                    }
                    break;

                case 5: // Randsäule 1
                case 6: // Randsäule 2
                case 7: // Eckstütze
                    {
                        // Unit cases 5 to 7 use a circle of diameter a − 10 mm, sampled every 11°.
                        // That gives 33 points, from 0° to 352°.
                        double d11 = (picColumn.get_a(MeasurementService.MainLinearUnit) - thickness) / 2;
                        for (int angle = 0; angle < 360; angle += 11)
                        {
                            PolygonColumn.Add(new PointD(Math.Cos(fun(angle)) * d11, Math.Sin(fun(angle)) * d11));
                        }
                    }
                    break;

                case 8: // Wandreiter
                    {
                        // Unit case 8 gives a six-point outline: a square of side a − 10 mm with a
                        // notch of size (a − min(a, b)) cut from the upper-left corner. When b ≥ a
                        // the notch size is 0 and the outline stays square.
                        double douter_450 = picColumn.get_a(MeasurementService.MainLinearUnit) - thickness;
                        double dinner_450 = (Math.Min(picColumn.get_a(MeasurementService.MainLinearUnit), picColumn[MeasurementService.MainLinearUnit]) - thickness);

                        PolygonColumn.Add(new PointD(douter_450 / 2, douter_450 / 2));
                        PolygonColumn.Add(new PointD(-douter_450 / 2 + (douter_450 - dinner_450), douter_450 / 2));
                        PolygonColumn.Add(new PointD(-douter_450 / 2 + (douter_450 - dinner_450), douter_450 / 2 - (douter_450 - dinner_450)));
                        PolygonColumn.Add(new PointD(-douter_450 / 2, douter_450 / 2 - (douter_450 - dinner_450)));
                        PolygonColumn.Add(new PointD(-douter_450 / 2, -douter_450 / 2));
                        PolygonColumn.Add(new PointD(douter_450 / 2, -douter_450 / 2));

                        // The angle is 0 unless the column sits at the left-and-down,
                        // right-and-down or right-and-up edges (90, 180 or −90). When several
                        // pairs hold, the later test sets the value.
                        int angle = 0;
                        if (picColumn.IsEdgeLeft && picColumn.IsEdgeDown)
                            angle = 90;

                        if (picColumn.IsEdgeRight && picColumn.IsEdgeDown)
                            angle = 180;

                        if (picColumn.IsEdgeRight && picColumn.IsEdgeUp)
                            angle = -90;

                        foreach (var polyPoint in PolygonColumn)
                            SellaVia.Math.Geo.DrivePoint_DEG(polyPoint, new PointD(), angle);
                    }
                    break;

                case 9: // Randbalken 2
                    {
                        double b900 = picColumn.get_a(MeasurementService.MainLinearUnit) - thickness;
                        double b285 = picColumn[MeasurementService.MainLinearUnit] - thickness;

                        // For a column at the left or right edge, the a and b extents are swapped,
                        // so the long side lies along the other axis.
                        if (picColumn.IsEdgeLeft || picColumn.IsEdgeRight)
                        {
                            double buff = b900;
                            b900 = b285;
                            b285 = buff;
                        }

                        PolygonColumn.Add(new PointD(-b285 / 2, -b900 / 2));
                        PolygonColumn.Add(new PointD(b285 / 2, -b900 / 2));
                        PolygonColumn.Add(new PointD(b285 / 2, b900 / 2));
                        PolygonColumn.Add(new PointD(-b285 / 2, b900 / 2));
                    }
                    break;

                case 10: // Rundstütze
                    {
                        // Unit case 10 uses a rounded oblong. Two half-circles of radius depth/2
                        // are centred at ±connect/2, where connect = width − depth, and straight
                        // edges join them when connect > 0. For example a = 400 and b = 300 give
                        // width 390, depth 290, radius 145 and straight edges from x = −50 to 50
                        // at y = ±145.
                        double widthColumn = (picColumn.get_a(MeasurementService.MainLinearUnit) - thickness);
                        double depthColumn = (picColumn[MeasurementService.MainLinearUnit] - thickness);
                        // it have to be a >= b -> "swap" if b>a 
                        if (depthColumn > widthColumn)
                        {
                            double buff = widthColumn;
                            widthColumn = depthColumn;
                            depthColumn = buff;
                        }

                        // calc the round column
                        double radius = depthColumn / 2;
                        double connect = (widthColumn - depthColumn);
                        if (connect > 0)
                        {
                            PolygonColumn.Add(new PointD(-connect / 2, -radius));
                            PolygonColumn.Add(new PointD(connect / 2, -radius));
                        }

                        // Right half-circle from −90° to 85° in 5° steps (36 points). The loop
                        // below adds the left half from 90° to 265° in the same way.
                        for (int i = -90; i < 90; i += 5)
                        {
                            PolygonColumn.Add(new PointD(Math.Cos(fun(i)) * radius + connect / 2, Math.Sin(fun(i)) * radius));
                        }

                        if (connect > 0)
                        {
                            PolygonColumn.Add(new PointD(connect / 2, radius));
                            PolygonColumn.Add(new PointD(-connect / 2, radius));
                        }

                        for (int i = 90; i < 270; i += 5)
                        {
                            PolygonColumn.Add(new PointD(Math.Cos(fun(i)) * radius - connect / 2, Math.Sin(fun(i)) * radius));
                        }

                        // rotate to show farming for FLG900
                        widthColumn = (picColumn.get_a(MeasurementService.MainLinearUnit) - thickness);
                        depthColumn = (picColumn[MeasurementService.MainLinearUnit] - thickness);
                        if (depthColumn > widthColumn)
                        {
                            var zeroPoint = new PointD();
                            for (int i = 0; i < PolygonColumn.Count; i++)
                                SellaVia.Math.Geo.DrivePoint_DEG(PolygonColumn[i], zeroPoint, 90);
                        }
                    }
                    break;

                default:
                    return false;
            }

            // Convert PositionOpening
            OpeningList list_of_openings = Position.Geometry.OpeningsList;

            bool isPenetrated = false;
            for (int openingNr = 0; openingNr < list_of_openings.Count; openingNr++)
            {
                bool inPolygon = false;

                // Create Needed Data Classes
                List<PointD> OpeningPolygon = new List<PointD>();
                Opening opening = list_of_openings[openingNr];
                PointD openingMesurePoint = new PointD(opening.get_xs(MeasurementService.MainLinearUnit),
                                                       opening.get_ys(MeasurementService.MainLinearUnit));

                inPolygon = SellaVia.Math.Geo.PointInPolygon(PolygonColumn, openingMesurePoint);
                // Openings are only built as outlines when the centre test fails. dy ≠ 0 means a
                // dx × dy rectangle; dy = 0 means a circle of diameter dx with 33 points every
                // 11°.
                if (!inPolygon)
                {
                    if (opening.get_dy(MeasurementService.MainLinearUnit) != 0)
                    {
                        double rectw = opening.get_dx(MeasurementService.MainLinearUnit);
                        double recth = opening.get_dy(MeasurementService.MainLinearUnit);
                        OpeningPolygon.Add(new PointD(-rectw / 2 + openingMesurePoint.X, -recth / 2 + openingMesurePoint.Y));
                        OpeningPolygon.Add(new PointD(rectw / 2 + openingMesurePoint.X, -recth / 2 + openingMesurePoint.Y));
                        OpeningPolygon.Add(new PointD(rectw / 2 + openingMesurePoint.X, recth / 2 + openingMesurePoint.Y));
                        OpeningPolygon.Add(new PointD(-rectw / 2 + openingMesurePoint.X, recth / 2 + openingMesurePoint.Y));
                    }
                    else
                    {
                        double radisX = opening.get_dx(MeasurementService.MainLinearUnit) / 2;
                        for (int angle = 0; angle < 360; angle += 11)
                        {
                            OpeningPolygon.Add(new PointD(Math.Cos(fun(angle)) * radisX + openingMesurePoint.X,
                                                          Math.Sin(fun(angle)) * radisX + openingMesurePoint.Y));
                        }
                    }

                    inPolygon = SellaVia.Math.Geo.PolygonInterpenetration(PolygonColumn, OpeningPolygon);
                }

                if (inPolygon)
                {
                    indices.Add(openingNr);
                }

                // Keeps the overall result true once any opening has hit, while the loop continues
                // to collect every colliding index.
                isPenetrated = isPenetrated || inPolygon;
            }

            return isPenetrated;
        }

        /// <summary>
        /// Applies only to the slab product with a joint perpendicular to the lattice girders. The
        /// bound is 440 mm, matching the 44 cm in the message. The distance used depends on the
        /// girder direction: e for parallel, c for perpendicular. For unit cases other than 2, 3,
        /// 4, 6 and 7 the result is false and the property name stays empty.
        /// </summary>
        protected bool checkEdgeDistanceParallelGap(HDBPosition position, out string edgeDistancePropertyname)
        {
            edgeDistancePropertyname = string.Empty;
            bool result = false;

            switch (position.Common.UnitCase)
            {
                case 2: // quadratic
                case 6: // edge support 2
                    result = position.Common.Product == EProduct.Slab &&
                             position.Pririra.JointPerpendicularToFDB &&
                             position.Pririra.DirectionOfFDB == ELatticeGirderDirection.Parallel &&
                             position.Geometry.Column.get_e(Linear.mm) < 440;
                    edgeDistancePropertyname = "Column.e";
                    break;

                case 3: // 3 rectangular
                    result = position.Common.Product == EProduct.Slab &&
                             position.Pririra.JointPerpendicularToFDB &&
                             position.Pririra.DirectionOfFDB == ELatticeGirderDirection.Perpendicular &&
                             position.Geometry.Column.get_c(Linear.mm) < 440;
                    edgeDistancePropertyname = "Column.c";
                    break;

                case 4: // 3 rectangular 90
                case 7: // corner support
                    result = position.Common.Product == EProduct.Slab &&
                             position.Pririra.JointPerpendicularToFDB &&
                             ((position.Pririra.DirectionOfFDB == ELatticeGirderDirection.Perpendicular && position.Geometry.Column.get_c(Linear.mm) < 440) ||
                              (position.Pririra.DirectionOfFDB == ELatticeGirderDirection.Parallel && position.Geometry.Column.get_e(Linear.mm) < 440));
                    // The property name follows the direction even when the check is false, so for
                    // unit cases 4 and 7 it is always Column.c or Column.e.
                    edgeDistancePropertyname = (position.Pririra.DirectionOfFDB == ELatticeGirderDirection.Perpendicular) ? "Column.c" : "Column.e";
                    break;
            }

            return result;
        }

        #endregion Detail

        #region Utilities

        /// <summary>
        /// For the EC2/DIN-style group the factor is 12 for unit case 1 and 2 otherwise. For SIA
        /// codes it is 2 for unit cases 8 and 9 and 1000 otherwise. Any other code gives NaN, which
        /// makes the caller's comparison false.
        /// </summary>
        protected virtual double getAgreaterFactorB(int unitCase)
        {
            switch (Position.Common.DesignCode)
            {
                case "BEL":
                case "ESP":
                case "HUN":
                case "SWE":
                case "ETA":
                case "BS":
                case "CZ":
                case "PL":
                case "SOLRITO + DIN 1045-1":
                case "DIN 1045-1":
                case "EC2FRA":
                case "EC2SWE":
                case "ETASWE":
                case "EC2ITA":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ÖNorm97":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    return Convert.ToDouble((unitCase == 1) ? 12 : 2);
                case "SIA 262 03":
                case "SIA 262":
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    return Convert.ToDouble((unitCase == 8 | unitCase == 9) ? 2 : 1000);
            }
            return double.NaN;
        }

        /// <summary>
        /// Same code groups as getAgreaterFactorB, with extra cases. For the EC2/DIN group: 12 for
        /// unit case 1, 1 for unit case 9, 2 otherwise. For SIA: 1 for unit case 8, 2 for unit case
        /// 9, 1000 otherwise. NaN for unlisted codes.
        /// </summary>
        protected virtual double getBgreaterFactorA(int unitCase)
        {
            switch (Position.Common.DesignCode)
            {
                case "BEL":
                case "ESP":
                case "HUN":
                case "SWE":
                case "ETA":
                case "BS":
                case "CZ":
                case "PL":
                case "SOLRITO + DIN 1045-1":
                case "DIN 1045-1":
                case "EC2FRA":
                case "EC2SWE":
                case "ETASWE":
                case "EC2ITA":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ÖNorm97":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    switch (unitCase)
                    {
                        case 1:
                            return 12.0;

                        case 9:
                            return 1.0;

                        default:
                            return 2.0;
                    }

                case "SIA 262 03":
                case "SIA 262":
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    switch (unitCase)
                    {
                        case 8:
                            return 1.0;

                        case 9:
                            return 2.0;

                        default:
                            return 1000.0;
                    }
            }

            return double.NaN;
        }

        /// <summary>
        /// 3.5 for unit cases 5 to 7 and 10, 0 otherwise. checkAgreaterD only asks for cases 5 to
        /// 7, so the value 0 only appears for other unit cases.
        /// </summary>
        protected virtual double getDFactorRound(int unitCase)
        {
            if (unitCase >= 5 && unitCase <= 7)
                return 3.5;

            if (unitCase == 10)
                return 3.5;

            return 0;
        }

        /// <summary>
        /// Returns the numeric limit shown in spread-of-influence messages, using the same code
        /// groups as checkDgreaterSpreadOfInfluence so the text matches the failed rule. For SWE it
        /// gives the min of twice the other side and 2.8 * dm, or NaN for unit cases other than 2,
        /// 8 and 9. Unlisted codes get 2 * h.
        /// </summary>
        protected virtual double getMaxDOnSpreadOfInfluence(HDBPosition position)
        {
            double dm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
            double h = position.Geometry.Slab.h[MeasurementService.MainLinearUnit];
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            // abfrage des tools/income config design code
            switch (Position.Common.DesignCode)
            {
                case "ÖNorm97":
                case "PL": // PL_EC2
                case "CZ":
                case "HUN":
                case "ESP":
                case "BEL":
                    return 2.8 * dm;

                case "SWE":
                    if (position.Common.UnitCase == 8) { return Math.Min(2 * b, 2.8 * dm); }
                    if (position.Common.UnitCase == 2 || position.Common.UnitCase == 9) { return Math.Min(2 * a, 2.8 * dm); }
                    return double.NaN;

                case "ETA":
                case "SOLRITO + DIN 1045-1":
                case "DIN 1045-1":
                case "EC2FRA":
                case "EC2SWE":
                case "ETASWE":
                case "EC2ITA":
                case "ETANOR":
                case "EC2D":
                case "EC2A":
                case "ETAD":
                case "ETAA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    {
                        // For unit case 4 under these codes this call throws. It is only reached
                        // through getMaxDOnSpreadOfInfluenceText, which case 4 of
                        // setMessageDgreaterSpreadOfInfluence calls only for Dm28, a result these
                        // codes never give.
                        return getMaxSpreadOfInfluenceDIN(position);
                    }

                case "SIA 262":
                case "SIA 262 03":
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    {
                        double dmY = position.Geometry.Slab.DmY[MeasurementService.MainLinearUnit];
                        return 1.5 * Math.Max(dm, dmY);
                    }

                default:
                    return 2.0 * h;
            }
        }

        /// <summary>
        /// Single-limit DIN/EC2 formulas per unit case. For example dm = 200 and a = 300 give, for
        /// unit case 2, 1120 − 300 = 820, and for unit case 9, 820 / 2 = 410. Unit case 4 has two
        /// limits and must go through getMaxSpreadOfInfluenceDINCase4. Other unit cases give 0.
        /// </summary>
        protected virtual double getMaxSpreadOfInfluenceDIN(HDBPosition position)
        {
            double dmmm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            switch (position.Common.UnitCase)
            {
                case 3: //   WHD_MaxDim.MaxBmDM28Linien = (dmmm * 5.6) - (Math.Min(MaxBreitev, dmmm * 2.8))
                    return dmmm * 5.6 - Math.Min(b, dmmm * 2.8);

                case 4:
                    throw new InvalidOperationException("getMaxSpreadOfInfluenceDINCase4");

                case 8: // WHD_MaxDim.MaxBmDM28Linien = dmmm * 1.4
                    return dmmm * 1.4;

                case 2: //   WHD_MaxDim.MaxBmDM28Linien = (dmmm * 5.6) - (Math.Min(MaxAmaße, dmmm * 2.8))
                    return dmmm * 5.6 - Math.Min(a, dmmm * 2.8);

                case 9: //  WHD_MaxDim.MaxBmDM28Linien = (dmmm * 5.6 - (Math.Min(MaxAmaße, dmmm * 2.8))) / 2
                    return (dmmm * 5.6 - (Math.Min(a, dmmm * 2.8))) / 2;

                default:
                    return 0;
            }
        }

        /// <summary>
        /// Both outputs stay NaN unless the unit case is 4. For example dm = 200, a = 300 and b =
        /// 500 give maxA = 1120 − 500 = 620 and maxB = 1120 − 300 = 820.
        /// </summary>
        protected virtual void getMaxSpreadOfInfluenceDINCase4(HDBPosition position, out double maxA, out double maxB)
        {
            double dmmm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            maxA = double.NaN;
            maxB = double.NaN;

            if (position.Common.UnitCase == 4)
            {
                maxA = dmmm * 5.6 - Math.Min(b, dmmm * 2.8);
                maxB = dmmm * 5.6 - Math.Min(a, dmmm * 2.8);
            }
        }

        /// <summary>
        /// Picks the larger column side, with b on a tie. setMessageDgreaterSpreadOfInfluence uses
        /// it to attach a Dm28 message in unit case 4.
        /// </summary>
        protected virtual string getMaxSpreadOfInfluencePropertyCase4(HDBPosition position)
        {
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            return a > b ? "Column.a" : "Column.b";
        }

        protected virtual string getMinSpreadOfInfluencePropertyCase4(HDBPosition position)
        {
            double a = position.Geometry.Column.get_a(MeasurementService.MainLinearUnit);
            double b = position.Geometry.Column[MeasurementService.MainLinearUnit];

            return a > b ? "Column.b" : "Column.a";
        }

        /// <summary>
        /// Text is the resource's "greater than" word, then the limit from
        /// getMaxDOnSpreadOfInfluence (formatted with ToString, unrounded), then the formula for
        /// the given result. The switch matches exact enum values, so a combined value such as
        /// Case4A | Case4B gets no formula, and W2 outside unit cases 8 and 9 adds none either.
        /// </summary>
        protected virtual string getMaxDOnSpreadOfInfluenceText(HDBPosition position, EResultSpreadOfInfluence result)
        {
            if (result == EResultSpreadOfInfluence.NoError)
                return string.Empty;

            var valAsStr = getMaxDOnSpreadOfInfluence(position).ToString();

            switch (result)
            {
                case EResultSpreadOfInfluence.Case2:
                    valAsStr += " ((5.6 * Slab.dm - [Min(Column.a, 2.8 * Slab.dm)]))";
                    break;

                case EResultSpreadOfInfluence.Case3:
                    valAsStr += " ((5.6 * Slab.dm - [Min(Column.b, 2.8 * Slab.dm)]))";
                    break;

                // Case4 (0x80) on its own is never returned by the checks; only Case4A, Case4B or
                // both are, and case 4 formats their text without this method.
                case EResultSpreadOfInfluence.Case4: // not set Case4_A or Case4_B
                    throw new InvalidOperationException();

                case EResultSpreadOfInfluence.Dm28:
                    valAsStr += " (2.8 * Slab.dm)";
                    break;

                case EResultSpreadOfInfluence.Dm14:
                    valAsStr += " (1.4 * Slab.dm)";
                    break;

                case EResultSpreadOfInfluence.Dm15:
                    switch (Position.Common.DesignCode)
                    {
                        case "SIA 262":
                        case "SIA 262 03":
                        case "SIA 262:2013":
                        case "SIA 262:2013 03":
                            {
                                var slabDm = position.Geometry.Slab.dm[MeasurementService.MainLinearUnit];
                                var slabDmY = position.Geometry.Slab.DmY[MeasurementService.MainLinearUnit];

                                // For SIA codes, the formula names whichever of dm and DmY is
                                // larger, matching 1.5 * max(dm, DmY).
                                valAsStr += ((slabDm < slabDmY) ? " (1.5 * Slab.DmY)" : " (1.5 * Slab.dm)");
                            }
                            break;

                        default:
                            valAsStr += " (1.5 * Slab.dm)";
                            break;
                    }
                    break;

                case EResultSpreadOfInfluence.H2:
                    valAsStr += " (2 * Slab.h)";
                    break;

                case EResultSpreadOfInfluence.W2:
                    if (position.Common.UnitCase == 8)
                    {
                        valAsStr += " (2 * Column.b)";
                    }
                    else if (position.Common.UnitCase == 9)
                    {
                        valAsStr += " (2 * Column.a)";
                    }
                    break;

                case EResultSpreadOfInfluence.Case9DINAOrDM:
                    valAsStr += " ((5.6 * Slab.dm - [Min(Column.a, 2.8 * Slab.dm)]) /2)";
                    break;

                case EResultSpreadOfInfluence.Case9DINA:
                    valAsStr += " (Column.a)";
                    break;
            }

            return $"{ValueRangeRessource.IsGreaterThan} {valAsStr}";
        }

        /// <summary>
        /// Column-to-dm factor for SIA checks by unit case: 12 for unit cases 1 and 10, 6 for 2, 8
        /// and 9, 3 for 3 and 4, 4 for 5 to 7. An unknown unit case gives 0.
        /// </summary>
        protected virtual int getSIADmAFactor(HDBPosition position)
        {
            switch (position.Common.UnitCase)
            {
                case 1: // circular 120
                case 10: // round column
                    return 12;

                case 2: // quadratic 125
                    return 6;

                case 3: // rectangular 600
                    return 3;

                case 4: // rectangular90 600
                    return 3;

                case 5: // edge support 1
                case 6: // edge support 2
                case 7: // corner support
                    return 4;

                case 8: // wall rider
                case 9: // edge beam
                    return 6;
            }

            return 0;
        }

        /// <summary>
        /// Same table as getSIADmAFactor except unit case 9, which gets 3 for side b instead of 6.
        /// </summary>
        protected virtual int getSIADmBFactor(HDBPosition position)
        {
            switch (position.Common.UnitCase)
            {
                case 1: // circular 120
                case 10: // round column
                    return 12;

                case 2: // quadratic 125
                    return 6;

                case 3: // rectangular 600
                    return 3;

                case 4: // rectangular90 600
                    return 3;

                case 5: // edge support 1
                case 6: // edge support 2
                case 7: // corner support
                    return 4;

                case 8: // wall rider
                    return 6;

                case 9: // edge beam
                    return 3;
            }

            return 0;
        }

        /// <summary>
        /// Only the exact string "DIN 1045-1" gets factor 3; every other code, including "SOLRITO +
        /// DIN 1045-1", uses 6.
        /// </summary>
        protected virtual double getEdgeDistanceFactor()
        {
            switch (Position.Common.DesignCode)
            {
                case "DIN 1045-1":
                    return 3.0;
            }

            return 6.0;
        }

        /// <summary>
        /// True when any given string equals DesignCodeService.Code's ID under object.Equals, which
        /// for strings is an exact, case-sensitive match. An empty argument list gives false.
        /// </summary>
        protected virtual bool DesignCodeEquals(params string[] codes)
        {
            foreach (string code in codes)
            {
                if (object.Equals(code, ((DesignCode)DesignCodeService.Code).ID))
                    return true;
            }

            return false;
        }

        #endregion Utilities

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="ValidationKernel"/> class.
        /// </summary>
        /// <param name="applicationService">The application service.</param>
        public ValidationKernel(IApplicationService applicationService)
            : base(string.Empty)
        {
            // The value-range controller is not created here. It is only built in
            // OnServiceContainerChanged, so setMessageValueRange depends on that having run first.
            PerimeterService = applicationService.GetService<IPerimeterService>();
            MeasurementService = applicationService.GetService<IMeasurementService>() as AppMeasureUnit;
            DesignCodeService = applicationService.GetService<IDesignCodeService>();
        }

        #endregion Constructor

        #region MyRegion

        /// <summary>
        /// Can be null. checkBgreaterFactorA and checkAgreaterFactorB then return false instead of
        /// reading the blade-column flags.
        /// </summary>
        protected IPerimeterService PerimeterService { get; set; }

        /// <summary>
        /// Supplies MainLinearUnit and PointloadUnit for nearly every reading in this kernel.
        /// </summary>
        protected AppMeasureUnit MeasurementService { get; set; }

        /// <summary>
        /// Read by checkCompleteElements, which first tests it for null, and by DesignCodeEquals.
        /// </summary>
        protected IDesignCodeService DesignCodeService { get; set; }

        /// <summary>
        /// Created from the measurement service in OnServiceContainerChanged and set to null when
        /// the container is removed. setMessageValueRange calls it for every checked property.
        /// </summary>
        private ValueRangeController ValueRangeController { get; set; }

        #endregion MyRegion

        #region Methods

        /// <summary>
        /// Order matters here. A change of IsHDBS clears all messages before anything is
        /// recomputed. The value-range check runs for the changed property only, with an "HDBS."
        /// prefix while Position.IsHDBS holds (for example "Slab.h" becomes "HDBS.Slab.h"). Then
        /// every check from getAllCheckings runs, and listeners are notified once at the end.
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            if (args.PropertyName.Equals("IsHDBS"))
            {
                Clear();
            }

            setMessageValueRange(Position.IsHDBS ? string.Format("{0}.{1}", "HDBS", args.PropertyName) : args.PropertyName);

            invoke(getAllCheckings());
            fireMessageListChanged();
        }

        /// <summary>
        /// Provides all methods concerning validations.
        /// </summary>
        /// <returns>
        /// Actions, which calculate validation messages
        /// </returns>
        protected override IEnumerable<Action> getAllCheckings()
        {
            var actions = new List<Action>();

            if (Position.Common.UnitCase < 100) // not a HDBconnect unitcase
            {
                actions.Add(setMessagesDmHC);
                actions.Add(setMessageDmMin50PercentHeight);
                actions.Add(setMessageDmHa120);
                actions.Add(setMessageBgreaterFactorA);
                actions.Add(setMessageAgreaterFactorB);
                actions.Add(setMessageAgreaterD);
                actions.Add(setMessageDgreaterSpreadOfInfluence);
                actions.Add(setMessageSIA262AtoDM);
                actions.Add(setMessageSIA262BtoDM);
                actions.Add(setMessageEdgeDistanceC);
                actions.Add(setMessageEdgeDistanceE);
                actions.Add(setMessageOpeningInColumn);
                actions.Add(setMessagesVEd);
                actions.Add(setMessagesVEdMax);
                actions.Add(setMessagesVEdMaxGreaterVEd);
                actions.Add(setMessagesVEdMinGreaterVEdMax);
                actions.Add(setMessagesVEdMin);
                actions.Add(setMessageEdgeDistanceParallelGap);
                actions.Add(setMessageMinConcreteCoverUpForSolritoZ);
                actions.Add(setMessageMinConcreteCoverBottomForSolritoZ);
                actions.Add(setMessageMaxConcreteCoverUpForSolritoZ);
                actions.Add(setMessageMaxConcreteCoverBottomForSolritoZ);
            }

            return actions;
        }

        /// <summary>
        /// Reruns the range check for every property that has a defined range, in the key order of
        /// ValueRanges.
        /// </summary>
        protected override void setMessageValueRange()
        {
            foreach (string property in ValueRanges.Keys)
            {
                setMessageValueRange(property);
            }
        }

        /// <summary>
        /// A property without an entry in ValueRanges is ignored. Otherwise the value is read with
        /// the matching measurement type (Linear, Surface, PointMoment, Pointload, Lineload,
        /// Degree, Distributedload), or as a plain double for any other range. An empty result
        /// removes the property's message ID; a non-empty result adds it as an Error.
        /// </summary>
        protected virtual void setMessageValueRange(string propertyName)
        {
            // create needed validation data structures
            var ranges = ValueRanges;
            if (ranges.ContainsKey(propertyName))
            {
                var helper = new ValidationValueHelper();
                var vr = ranges[propertyName];
                var message = string.Empty;
                var id = helper.getId(propertyName);

                if (vr is IValueRange<Linear>)
                {
                    Linear value = helper.getValue<Linear>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Linear>)vr);
                }
                else if (vr is IValueRange<Surface>)
                {
                    Surface value = helper.getValue<Surface>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Surface>)vr);
                }
                else if (vr is IValueRange<PointMoment>)
                {
                    PointMoment value = helper.getValue<PointMoment>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<PointMoment>)vr);
                }
                else if (vr is IValueRange<Pointload>)
                {
                    Pointload value = helper.getValue<Pointload>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Pointload>)vr);
                }
                else if (vr is IValueRange<Lineload>)
                {
                    Lineload value = helper.getValue<Lineload>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Lineload>)vr);
                }
                else if (vr is IValueRange<Degree>)
                {
                    Degree value = helper.getValue<Degree>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Degree>)vr);
                }
                else if (vr is IValueRange<Distributedload>)
                {
                    Distributedload value = helper.getValue<Distributedload>(propertyName, Position);
                    message = ValueRangeController.check(value, (IValueRange<Distributedload>)vr);
                }
                else
                {
                    double value = helper.getValue<double>(propertyName, Position);
                    message = ValueRangeController.check(value, vr);
                }

                if (string.IsNullOrEmpty(message))
                {
                    Remove(id);
                }
                else
                {
                    Add(EValidationType.Error, id, propertyName, string.Empty, message);
                }
            }
        }

        /// <summary>
        /// All three services and the controller are replaced together from the new container, or
        /// all set to null when the container is removed. This keeps them from pointing at
        /// different containers.
        /// </summary>
        protected override void OnServiceContainerChanged(IApplicationService serviceContainer)
        {
            base.OnServiceContainerChanged(serviceContainer);

            if (serviceContainer != null)
            {
                var ms = (AppMeasureUnit)serviceContainer.GetService<IMeasurementService>();
                var ps = serviceContainer.GetService<IPerimeterService>();
                var ds = serviceContainer.GetService<IDesignCodeService>();
                PerimeterService = ps;
                MeasurementService = ms;
                DesignCodeService = ds;
                ValueRangeController = new ValueRangeController(ms);
            }
            else
            {
                PerimeterService = null;
                MeasurementService = null;
                DesignCodeService = null;
                ValueRangeController = null;
            }
        }

        /// <summary>
        /// Static helper that reads only its argument; no instance state is involved.
        /// </summary>
        protected internal static bool IsTop(SlabTyp slapType)
        {
            // Top is false only for ground slabs and single foundations.
            return slapType != SlabTyp.BottomPlate && !(slapType == SlabTyp.SingleFoundation);
        }

        /// <summary>
        /// Case-insensitive substring test. Any design code containing "SIA" treats dm and DmY as
        /// separate values, which enables the DmY checks above.
        /// </summary>
        protected bool DmIsSplitted()
        {
            return Position.Common.DesignCode.ToUpper().Contains("SIA");
        }
        #endregion Methods

        /// <summary>
        /// Values work like bit flags: Case4A (0x81) and Case4B (0x82) both carry the Case4 bit
        /// 0x80, so together they give 0x83, which setMessageDgreaterSpreadOfInfluence matches as
        /// Case4A | Case4B. Case3 (0x60) equals Case2 | Case9DINA (0x40 | 0x20), so results must be
        /// compared as whole values, not tested bit by bit.
        /// </summary>
        protected enum EResultSpreadOfInfluence
        {
            NoError = 0,

            Dm28 = 1,
            Dm14 = 2,
            Dm15 = 4,
            H2 = 8,
            W2 = 16,

            Case9DINA = 32,
            Case2 = 0x40,
            Case3 = 0x60,

            Case4 = 0x80,

            Case4A = 0x81,

            Case4B = 0x82,

            Case9DINAOrDM = 0x100
        }
    }    
}
