/*
 * Copies the entered values of the position shown in the view into a design-code calculation
 * object, in millimetres, newtons, N/mm, N/mm² and degrees. Assignment reads the view's model into
 * the position field, which the private methods then share. It picks one private method by testing
 * the runtime type of the calculation set through DesignCodeCalculation, so that property must be
 * set first. Each method writes anchor layout, slab geometry, material, loads and the anchor
 * selection flags into both sides, and reports the chosen Da to the availability object, which is
 * resolved lazily. The ETANOR path runs the EC2 path first and then adds its aggregate flags.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Measurement;
using SOLRITO.Contracts.EnumDictionary;
using ASFrame.Extensions;

namespace SOLRITO.Calculation.Kernel.SOLMENIA.InputAssignment
{
    /// <summary>
    /// Copies the entered values of the current SOLMENIA position into whichever design code
    /// calculation is set in DesignCodeCalculation. The left and right sides get the same geometry
    /// and anchor settings, and only the loads differ per side.
    /// </summary>
    internal class InputAssignment : IInputAssignment
    {
        private IApplicationService serviceContainer;
        /// <summary>
        /// Set by each Assignment call from the view's model and read by all four private
        /// assignment methods, so those methods only work after Assignment has stored a non-null
        /// position here.
        /// </summary>
        private IPositionHDBS position;
        /// <summary>
        /// Resolved once in the constructor; it stays null when no service container is passed.
        /// </summary>
        private IViewController viewController;
        /// <summary>
        /// Decides which assignment method runs. A null value or an unmatched type makes Assignment
        /// stop after reading the position, without writing anything.
        /// </summary>
        private IDesignCodeCalculation designCodeCalculation;
        /// <summary>
        /// Backing field for AV; null until the first AV read, or until the provider returns a
        /// non-null instance.
        /// </summary>
        protected clsHDB_Availability av;
        protected IServiceProvider serviceProvider;
        /// <summary>
        /// Two providers are kept apart: the application service container supplies the view
        /// controller at once, while the kernel provider is only stored and is asked later, on the
        /// first AV read.
        /// </summary>
        public InputAssignment(IApplicationService serviceContainer, IServiceProvider calculationKernelService)
        {
            this.serviceContainer = serviceContainer;
            this.serviceProvider = calculationKernelService;
            if (serviceContainer != null)
            {
                this.viewController =
                    serviceContainer.GetService<IViewController>();
            }
        }

        /// <summary>
        /// Asks the kernel service provider on first use and caches the result in av, so later
        /// reads return the same object. A null result is not cached, so the next read asks again.
        /// A null serviceProvider makes the first read throw.
        /// </summary>
        protected clsHDB_Availability AV
        {
            get
            {
                if (av == null)
                {
                    av = serviceProvider.GetService<clsHDB_Availability>();
                }
                return av;
            }
        }

        /// <summary>
        /// Zuordnung der Eigabewerte für die Berechnung
        /// </summary>
        public void Assignment()
        {
            // The view's model must be an SOLMENIA position. Any other model leaves the calculation
            // untouched. viewController is null if no service container was given, and then this
            // line throws.
            position = viewController.Model as IPositionHDBS;
            // A model that is not a position ends the call here before any calculation field is
            // written, though the field has already been overwritten with null.
            if (position == null)
                return;
            // SIA 262
            if (designCodeCalculation is SOLMENIACalculationSIA262)
            {
                SIA262_Assignment();
                return;
            }
            // SIA 262 2013
            if (designCodeCalculation is HDBSCalculationSIA262_2013)
            {
                SIA262_2013_Assignment();
                return;
            }

            // ETANOR
            if (designCodeCalculation is HDBSCalculationETANOR)
            {
                ETANOR_Assigment();
                return;
            }
            if(designCodeCalculation is HDBSCalculationEC2)
            {
                EC2_Assignment();
                return;
            }
        }

        /// <summary>
        /// Die einzelnen Berechnungsnormen.
        /// </summary>
        public IDesignCodeCalculation DesignCodeCalculation
        {
            get => designCodeCalculation;
            // Setting a new calculation does not fill it; Assignment must be called again to copy
            // the inputs into the new object.
            set => designCodeCalculation = value;
        }

        /// <summary>
        /// Zuordnung der Eingabewerte und den Calculations - SIA 262
        /// </summary>
        private void SIA262_Assignment()
        {
            // The cast cannot give null here, because Assignment calls this method only after the
            // same type test.
            SOLMENIACalculationSIA262 calc = designCodeCalculation as SOLMENIACalculationSIA262;
            calc.Left.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Right.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Left.Alignment = position.AnchorConfig.Alignment;
            calc.Right.Alignment = position.AnchorConfig.Alignment;
            // InputOptions is a flag set, and the InputA bit alone decides whether the entered sa
            // is passed. With InputA and BLikeA set, for example, sa gets the entered value, sb is
            // -1 and SbLikeSa is true.
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputA) == EAnchorInputOption.InputA)
            {
                // Spacings are read in millimetres, so sa reaches the calculation as a plain
                // double in mm.
                calc.Left.sa = position.AnchorConfig.Sa.Value(Linear.mm);
                calc.Right.sa = position.AnchorConfig.Sa.Value(Linear.mm);
            }
            else
            {
                // -1 goes to both sides whenever the InputA bit is clear, so no value from an
                // earlier call stays behind.
                calc.Left.sa = -1;
                calc.Right.sa = -1;
            }
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputB) == EAnchorInputOption.InputB)
            {
                calc.Left.sb = position.AnchorConfig.Sb.Value(Linear.mm);
                calc.Right.sb = position.AnchorConfig.Sb.Value(Linear.mm);
            }
            else
            {
                calc.Left.sb = -1;
                calc.Right.sb = -1;
            }
            // True only when the BLikeA flag is set in InputOptions.
            calc.SbLikeSa = (position.AnchorConfig.InputOptions & EAnchorInputOption.BLikeA) == EAnchorInputOption.BLikeA;
            // Plattendicke
            double beff = position.Geometry.Slab.Beff.Value(Linear.mm);
            // The option is copied before it is tested, so the calculation receives both the
            // option and the width it produced.
            calc.SlabWidthOption = position.Geometry.Slab.SlabWidthOption;
            if (calc.SlabWidthOption == ESlabWidthOption.RestrictedAt1m)
            {
                // RestrictedAt1m overrides the entered width: a Beff of 2500 mm becomes 1000 mm.
                // This local beff also scales the shear load Ad further down.
                beff = 1000;
            }
            calc.beff = beff;
            // t comes from the support geometry, while h, dm and z come from the slab.
            calc.t = position.Geometry.Support.T.Value(SellaVia.Measurement.Linear.mm);
            calc.Left.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Right.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Left.dm = position.Geometry.Slab.D.Value(Linear.mm);
            calc.Right.dm = position.Geometry.Slab.D.Value(Linear.mm);

            // Only these two options set z. Any other option leaves z on both sides at whatever
            // value the calculation object already held.
            switch (position.Geometry.Slab.InputOptions)
            {
                case ESlabInputOption.DMinus10:
                    // z is 0.9 times the slab depth D, so D = 250 mm gives z = 225 mm.
                    calc.Left.z = 0.9 * position.Geometry.Slab.D.Value(Linear.mm);
                    calc.Right.z = 0.9 * position.Geometry.Slab.D.Value(Linear.mm);
                    break;
                case ESlabInputOption.Z:
                    // The entered Z is capped at D: Z = 240 mm with D = 220 mm gives z = 220 mm,
                    // while Z = 200 mm is kept as is.
                    calc.Left.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    calc.Right.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    break;
            }

            calc.Left.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Right.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Left.cu = position.Geometry.Slab.Cu.Value(Linear.mm);
            calc.Right.cu = position.Geometry.Slab.Cu.Value(Linear.mm);

            // Material
            calc.Concrete = position.Material.Concrete;
            // Alpha is passed in degrees, not radians.
            calc.Alpha = position.Material.Alpha.Value(Degree.DEG);
            // Here md_mRd comes straight from the input. The 2013 variant can replace it with a
            // fixed value.
            calc.md_mRd = position.Material.Md_MRd;
            calc.Dmax = position.Material.GrainSize.Value(Linear.mm);

            // Lastobjekte
            calc.SupportType = position.Common.SupportType;


            // VEd in kN/m times beff in mm, divided by 1000 and then multiplied by 1000, gives the
            // load on the effective width in N. For example, 150 kN/m over 1000 mm gives 150 ×
            // 1000 / 1000 × 1000 = 150000.
            calc.Left.Ad = position.Loads.Left.VEd.Value(Lineload.kN_m) * beff / 1000 * 1000;
            calc.Right.Ad = position.Loads.Right.VEd.Value(Lineload.kN_m) * beff / 1000 * 1000;
            // The distributed load is passed in N/mm² for every slab type, unlike the line and
            // point loads below.
            calc.Left.DistributedGdQd = position.Loads.Left.DistributedGdQd.Value(Distributedload.N_mm2);
            calc.Right.DistributedGdQd = position.Loads.Right.DistributedGdQd.Value(Distributedload.N_mm2);

            // The load option is copied for every slab type, including those for which the line
            // and point values below stay zero.
            calc.Left.LoadOption = position.Loads.Left.LoadOption;
            calc.Right.LoadOption = position.Loads.Right.LoadOption;
            // All line and point fields are cleared first. Each side then fills only one of the
            // two groups, and some slab types fill none, so without this reset values from an
            // earlier Assignment on the same object would remain.
            calc.Left.LineGdQd = 0; calc.Right.LineGdQd = 0;
            calc.Left.LineA = 0; calc.Right.LineA = 0;
            calc.Left.PointGdQd = 0; calc.Right.PointGdQd = 0;
            calc.Left.PointA = 0; calc.Right.PointA = 0;
            calc.Left.PointB = 0; calc.Right.PointB = 0;

            switch (position.Geometry.Slab.SlabType)
            {
                case SlabTyp.CastInSituSlab:
                case SlabTyp.PrefabricatedSlab:
                    // LineLoad
                    if (position.Loads.Left.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Left.LineGdQd = position.Loads.Left.LineGdQd.Value(Lineload.N_mm);
                        calc.Left.LineA = position.Loads.Left.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        // A point load carries a force in N and two distances A and B in mm. A
                        // line load carries only a load per length in N/mm and one distance.
                        calc.Left.PointGdQd = position.Loads.Left.PointGdQd.Value(Pointload.N);
                        calc.Left.PointA = position.Loads.Left.PointA.Value(Linear.mm);
                        calc.Left.PointB = position.Loads.Left.PointB.Value(Linear.mm);
                    }
                    // LineLoad
                    if (position.Loads.Right.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Right.LineGdQd = position.Loads.Right.LineGdQd.Value(Lineload.N_mm);
                        calc.Right.LineA = position.Loads.Right.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        calc.Right.PointGdQd = position.Loads.Right.PointGdQd.Value(Pointload.N);
                        calc.Right.PointA = position.Loads.Right.PointA.Value(Linear.mm);
                        calc.Right.PointB = position.Loads.Right.PointB.Value(Linear.mm);
                    }
                    break;
                // Bottom plates and single foundations pass no line or point load; those fields stay 0.
                case SlabTyp.BottomPlate:
                case SlabTyp.SingleFoundation:
                    break;
            }

            // The required shear reinforcement is passed only when the input type is InputAswReq.
            // For every other input type both sides get 0 and the entered values are not used.
            calc.ShearReinforcementInputType = position.Common.ShearReinforcementInputType;
            calc.Left.req_As_sw_m2 = position.Common.ShearReinforcementInputType == EShearReinforcementInputType.InputAswReq
                ? position.Loads.Left.RequiredShearReinforcement.Value(Surface.mm2) : 0;
            calc.Right.req_As_sw_m2 = position.Common.ShearReinforcementInputType == EShearReinforcementInputType.InputAswReq
                ? position.Loads.Right.RequiredShearReinforcement.Value(Surface.mm2) : 0;
            // AreaLength is copied to both sides whatever the shear input type is.
            calc.Left.lA = position.Loads.Left.AreaLength.Value(Linear.mm);
            calc.Right.lA = position.Loads.Right.AreaLength.Value(Linear.mm);

            // Angabe aus Program
            double d_select_Bolzen = position.AnchorConfig.Da.Value(Linear.mm);

            // Da in mm is cast to int before it is passed to the availability object, and a zero
            // or negative Da passes 0. The cast drops the fraction, so 16.7 mm is passed as 16.
            if (d_select_Bolzen > 0)
            {
                AV.AnchorSpecification((int)d_select_Bolzen);
            }
            else
            {
                AV.AnchorSpecification(0);
            }

            // Both flags are reset before the switch, so only the default branch can leave them
            // true.
            calc.Left.IsdAauto = false;
            calc.Right.IsdAauto = false;

            // The eight flags follow the case values in order: 10, 12, 14, 16, 18, 20, 24 and 25.
            // An exact match sets only its own flag, so Da = 16 sets only the fourth.
            switch ((int)d_select_Bolzen)
            {
                case 10:
                    calc.Set_select_dA(true, false, false, false, false, false, false, false);
                    break;
                case 12:
                    calc.Set_select_dA(false, true, false, false, false, false, false, false);
                    break;
                case 14:
                    calc.Set_select_dA(false, false, true, false, false, false, false, false);
                    break;
                case 16:
                    calc.Set_select_dA(false, false, false, true, false, false, false, false);
                    break;
                case 18:
                    calc.Set_select_dA(false, false, false, false, true, false, false, false);
                    break;
                case 20:
                    calc.Set_select_dA(false, false, false, false, false, true, false, false);
                    break;
                case 24:
                    calc.Set_select_dA(false, false, false, false, false, false, true, false);
                    break;
                case 25:
                    calc.Set_select_dA(false, false, false, false, false, false, false, true);
                    break;
                // Automatische wahl der Bolzen
                default:
                    // Any value not listed, such as 0 or 22, turns on every flag except the
                    // seventh (the one the 24 case sets) and marks both sides as automatic.
                    calc.Set_select_dA(true, true, true, true, true, true, false, true);
                    calc.Left.IsdAauto = true;
                    calc.Right.IsdAauto = true;
                    break;
            }

        }

        /// <summary>
        /// Zuordnung der Eingabewerte und den Calculations - SIA 262 2013
        /// </summary>
        private void SIA262_2013_Assignment()
        {
            // Follows the SIA 262 assignment step for step. The differences are that steel is
            // passed and that md_mRd can be fixed at 1.5.
            HDBSCalculationSIA262_2013 calc = designCodeCalculation as HDBSCalculationSIA262_2013;
            calc.Left.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Right.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Left.Alignment = position.AnchorConfig.Alignment;
            calc.Right.Alignment = position.AnchorConfig.Alignment;
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputA) == EAnchorInputOption.InputA)
            {
                calc.Left.sa = position.AnchorConfig.Sa.Value(Linear.mm);
                calc.Right.sa = position.AnchorConfig.Sa.Value(Linear.mm);
            }
            else
            {
                calc.Left.sa = -1;
                calc.Right.sa = -1;
            }
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputB) == EAnchorInputOption.InputB)
            {
                calc.Left.sb = position.AnchorConfig.Sb.Value(Linear.mm);
                calc.Right.sb = position.AnchorConfig.Sb.Value(Linear.mm);
            }
            else
            {
                calc.Left.sb = -1;
                calc.Right.sb = -1;
            }
            // As in SIA 262, SbLikeSa depends only on the BLikeA bit and not on whether InputA or
            // InputB is set.
            calc.SbLikeSa = (position.AnchorConfig.InputOptions & EAnchorInputOption.BLikeA) == EAnchorInputOption.BLikeA;
            // Plattendicke
            double beff = position.Geometry.Slab.Beff.Value(Linear.mm);
            calc.SlabWidthOption = position.Geometry.Slab.SlabWidthOption;
            // Same width rule as in SIA 262: with RestrictedAt1m, beff is 1000 mm both for the
            // slab width and for Ad.
            if (calc.SlabWidthOption == ESlabWidthOption.RestrictedAt1m)
            {
                beff = 1000;
            }
            calc.beff = beff;
            calc.t = position.Geometry.Support.T.Value(SellaVia.Measurement.Linear.mm);
            calc.Left.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Right.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Left.dm = position.Geometry.Slab.D.Value(Linear.mm);
            calc.Right.dm = position.Geometry.Slab.D.Value(Linear.mm);

            // z is derived exactly as in SIA 262, without the cover-based reduction of the EC2
            // path.
            switch (position.Geometry.Slab.InputOptions)
            {
                case ESlabInputOption.DMinus10:
                    calc.Left.z = 0.9 * position.Geometry.Slab.D.Value(Linear.mm);
                    calc.Right.z = 0.9 * position.Geometry.Slab.D.Value(Linear.mm);
                    break;
                case ESlabInputOption.Z:
                    calc.Left.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    calc.Right.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    break;
            }

            calc.Left.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Right.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Left.cu = position.Geometry.Slab.Cu.Value(Linear.mm);
            calc.Right.cu = position.Geometry.Slab.Cu.Value(Linear.mm);

            // Material
            calc.Concrete = position.Material.Concrete;
            // Steel is passed here only. The SIA 262 and EC2 assignments do not set it.
            calc.Steel = position.Material.Steel;
            calc.Alpha = position.Material.Alpha.Value(Degree.DEG);
            // When plastic deformation of the bending reinforcement is checked, the entered Md_MRd
            // is ignored and 1.5 is passed. Otherwise the entered ratio goes through.
            if (position.Material.BendingReinforcementPlasticDeformation)
            {
                calc.md_mRd = 1.5;
            }
            else
            {
                calc.md_mRd = position.Material.Md_MRd;
            }
            calc.Dmax = position.Material.GrainSize.Value(Linear.mm);

            // Lastobjekte
            calc.SupportType = position.Common.SupportType;


            // Same scaling as in SIA 262: 200 kN/m on beff = 1000 mm gives Ad = 200000.
            calc.Left.Ad = position.Loads.Left.VEd.Value(SellaVia.Measurement.Lineload.kN_m) * beff / 1000 * 1000;
            calc.Right.Ad = position.Loads.Right.VEd.Value(SellaVia.Measurement.Lineload.kN_m) * beff / 1000 * 1000;
            calc.Left.DistributedGdQd = position.Loads.Left.DistributedGdQd.Value(SellaVia.Measurement.Distributedload.N_mm2);
            calc.Right.DistributedGdQd = position.Loads.Right.DistributedGdQd.Value(SellaVia.Measurement.Distributedload.N_mm2);

            calc.Left.LoadOption = position.Loads.Left.LoadOption;
            calc.Right.LoadOption = position.Loads.Right.LoadOption;
            // Reset before the slab-type switch for the same reason as in SIA 262: each side fills
            // at most one load group.
            calc.Left.LineGdQd = 0; calc.Right.LineGdQd = 0;
            calc.Left.LineA = 0; calc.Right.LineA = 0;
            calc.Left.PointGdQd = 0; calc.Right.PointGdQd = 0;
            calc.Left.PointA = 0; calc.Right.PointA = 0;
            calc.Left.PointB = 0; calc.Right.PointB = 0;

            // Slab types outside these four cases leave the line and point fields at the zeros
            // just written.
            switch (position.Geometry.Slab.SlabType)
            {
                case SlabTyp.CastInSituSlab:
                case SlabTyp.PrefabricatedSlab:
                    // LineLoad
                    if (position.Loads.Left.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Left.LineGdQd = position.Loads.Left.LineGdQd.Value(Lineload.N_mm);
                        calc.Left.LineA = position.Loads.Left.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        calc.Left.PointGdQd = position.Loads.Left.PointGdQd.Value(Pointload.N);
                        calc.Left.PointA = position.Loads.Left.PointA.Value(Linear.mm);
                        calc.Left.PointB = position.Loads.Left.PointB.Value(Linear.mm);
                    }
                    // LineLoad
                    if (position.Loads.Right.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Right.LineGdQd = position.Loads.Right.LineGdQd.Value(Lineload.N_mm);
                        calc.Right.LineA = position.Loads.Right.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        calc.Right.PointGdQd = position.Loads.Right.PointGdQd.Value(Pointload.N);
                        calc.Right.PointA = position.Loads.Right.PointA.Value(Linear.mm);
                        calc.Right.PointB = position.Loads.Right.PointB.Value(Linear.mm);
                    }
                    break;
                case SlabTyp.BottomPlate:
                case SlabTyp.SingleFoundation:
                    break;
            }


            calc.ShearReinforcementInputType = position.Common.ShearReinforcementInputType;
            // As in SIA 262, the required reinforcement is zero unless the input type is
            // InputAswReq.
            calc.Left.req_As_sw_m2 = position.Common.ShearReinforcementInputType == EShearReinforcementInputType.InputAswReq
                ? position.Loads.Left.RequiredShearReinforcement.Value(Surface.mm2) : 0;
            calc.Right.req_As_sw_m2 = position.Common.ShearReinforcementInputType == EShearReinforcementInputType.InputAswReq
                ? position.Loads.Right.RequiredShearReinforcement.Value(Surface.mm2) : 0;
            calc.Left.lA = position.Loads.Left.AreaLength.Value(Linear.mm);
            calc.Right.lA = position.Loads.Right.AreaLength.Value(Linear.mm);

            // Angabe aus Program
            int intSelect = (int)position.AnchorConfig.Da.Value(Linear.mm);

            // The cast happens once, so the availability call and the switch below both use the
            // same truncated integer.
            if (intSelect > 0)
            {
                AV.AnchorSpecification(intSelect);
            }
            else
            {
                AV.AnchorSpecification(0);
            }

            calc.Left.IsdAauto = false;
            calc.Right.IsdAauto = false;

            // Same mapping as in SIA 262. A value not listed selects every flag except the seventh
            // and sets both sides to automatic.
            switch (intSelect)
            {
                case 10:
                    calc.Set_select_dA(true, false, false, false, false, false, false, false);
                    break;
                case 12:
                    calc.Set_select_dA(false, true, false, false, false, false, false, false);
                    break;
                case 14:
                    calc.Set_select_dA(false, false, true, false, false, false, false, false);
                    break;
                case 16:
                    calc.Set_select_dA(false, false, false, true, false, false, false, false);
                    break;
                case 18:
                    calc.Set_select_dA(false, false, false, false, true, false, false, false);
                    break;
                case 20:
                    calc.Set_select_dA(false, false, false, false, false, true, false, false);
                    break;
                case 24:
                    calc.Set_select_dA(false, false, false, false, false, false, true, false);
                    break;
                case 25:
                    calc.Set_select_dA(false, false, false, false, false, false, false, true);
                    break;
                // Automatische wahl der Bolzen
                default:
                    calc.Set_select_dA(true, true, true, true, true, true, false, true);
                    calc.Left.IsdAauto = true;
                    calc.Right.IsdAauto = true;
                    break;
            }

        }

        /// <summary>
        /// Zuordnung der Eingabewerte und den Calculations - EC2
        /// </summary>
        private void EC2_Assignment()
        {
            // Besides the fields all paths share, this method derives z from the cover and passes
            // RhoL, cotTheta and the transverse reinforcement option. It also passes the required
            // shear reinforcement without checking the input type.
            HDBSCalculationEC2 calc = (designCodeCalculation as HDBSCalculationEC2);
            calc.Left.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Right.max_nL = position.AnchorConfig.MaxAnchorCount;
            calc.Left.Alignment = position.AnchorConfig.Alignment;
            calc.Right.Alignment = position.AnchorConfig.Alignment;
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputA) == EAnchorInputOption.InputA)
            {
                calc.Left.sa = position.AnchorConfig.Sa.Value(Linear.mm);
                calc.Right.sa = position.AnchorConfig.Sa.Value(Linear.mm);
            }
            else
            {
                calc.Left.sa = -1;
                calc.Right.sa = -1;
            }
            if ((position.AnchorConfig.InputOptions & EAnchorInputOption.InputB) == EAnchorInputOption.InputB)
            {
                calc.Left.sb = position.AnchorConfig.Sb.Value(Linear.mm);
                calc.Right.sb = position.AnchorConfig.Sb.Value(Linear.mm);
            }
            else
            {
                calc.Left.sb = -1;
                calc.Right.sb = -1;
            }
            calc.SbLikeSa = (position.AnchorConfig.InputOptions & EAnchorInputOption.BLikeA) == EAnchorInputOption.BLikeA;
            // Plattendicke
            double beff = position.Geometry.Slab.Beff.Value(Linear.mm);
            calc.SlabWidthOption = position.Geometry.Slab.SlabWidthOption;
            if (calc.SlabWidthOption == ESlabWidthOption.RestrictedAt1m)
            {
                beff = 1000;
            }
            calc.beff = beff;
            calc.t = position.Geometry.Support.T.Value(SellaVia.Measurement.Linear.mm);
            calc.Left.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Right.h = position.Geometry.Slab.H.Value(Linear.mm);
            calc.Left.dm = position.Geometry.Slab.D.Value(Linear.mm);
            calc.Right.dm = position.Geometry.Slab.D.Value(Linear.mm);


            // With DMinus10, z is reduced by the cover, unless the design code is neither ETAD nor
            // contains EC2; in that case it falls back to 0.9 D.
            switch (position.Geometry.Slab.InputOptions)
            {
                case ESlabInputOption.DMinus10:
                    {
                        // phi_sl is the cover of one face: Co for cast-in-situ and prefabricated
                        // slabs, Cu for every other slab type.
                        double phi_sl = position.Geometry.Slab.SlabType == SlabTyp.CastInSituSlab
                                        || position.Geometry.Slab.SlabType == SlabTyp.PrefabricatedSlab
                            ? position.Geometry.Slab.Co.Value(Linear.mm)
                            : position.Geometry.Slab.Cu.Value(Linear.mm);

                        // Baugrund unten
                        if (position.Common.SupportType == ESupportType.IntermediatesSupports)
                        {
                            // Intermediate supports swap the faces, so a cast-in-situ slab then
                            // uses Cu and a bottom plate uses Co.
                            phi_sl = position.Geometry.Slab.SlabType == SlabTyp.CastInSituSlab ||
                               position.Geometry.Slab.SlabType == SlabTyp.PrefabricatedSlab
                        ? position.Geometry.Slab.Cu.Value(Linear.mm)
                        : position.Geometry.Slab.Co.Value(Linear.mm);

                        }

                        // z is 0.9 D, lowered to the larger of D − 2·phi_sl and D − phi_sl − 30
                        // when that is smaller. With D = 250 and phi_sl = 30 both terms are 190,
                        // so z = 190. With phi_sl = 20 they are 210 and 200, so z = 210, which is
                        // still below 225.
                        double valueZ = Math.Min(0.9 * position.Geometry.Slab.D.Value(Linear.mm),
                            Math.Max(position.Geometry.Slab.D.Value(Linear.mm) - 2 * phi_sl,
                                position.Geometry.Slab.D.Value(Linear.mm) - phi_sl - 30));

                        // Any design code other than ETAD or one containing EC2 discards the
                        // reduced value and keeps 0.9 D. A null DesignCode fails the first test
                        // and then throws in Contains.
                        if (!(position.Common.DesignCode == "ETAD" || position.Common.DesignCode.Contains("EC2")))
                        {
                            valueZ = 0.9 * position.Geometry.Slab.D.Value(Linear.mm);
                        }

                        // Both sides get the same z, because it is computed from the shared slab
                        // geometry.
                        calc.Left.z = valueZ;
                        calc.Right.z = valueZ;
                        break;
                    }
                case ESlabInputOption.Z:
                    // The Z option caps the entered value at D, as in the SIA paths.
                    calc.Left.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    calc.Right.z = Math.Min(position.Geometry.Slab.Z.Value(Linear.mm), position.Geometry.Slab.D.Value(Linear.mm));
                    break;
            }

            // The covers are copied after z is computed, but z reads them directly from the slab,
            // so this order has no effect on z.
            calc.Left.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Right.co = position.Geometry.Slab.Co.Value(Linear.mm);
            calc.Left.cu = position.Geometry.Slab.Cu.Value(Linear.mm);
            calc.Right.cu = position.Geometry.Slab.Cu.Value(Linear.mm);

            // Material
            calc.Concrete = position.Material.Concrete;
            calc.Alpha = position.Material.Alpha.Value(Degree.DEG);
            calc.md_mRd = position.Material.Md_MRd;
            calc.Dmax = position.Material.GrainSize.Value(Linear.mm);
            // RhoL is set only in this path, with the same value on both sides.
            calc.Left.RhoL = position.Material.RhoL;
            calc.Right.RhoL = position.Material.RhoL;
            // cotTheta starts at -1 on both sides and gets the entered value only if the test
            // below succeeds.
            calc.Left.cotTheta = -1;
            calc.Right.cotTheta = -1;
            // The entered cotTheta is used when UseInput is chosen or when the design code is
            // neither ETAD nor contains EC2. For ETAD or an EC2 code with another option, -1 is
            // passed. A null DesignCode throws here unless UseInput is chosen, because || stops
            // before the Contains call.
            if (position.Material.CotThetaOption == EMaterialCotOption.UseInput ||
                (position.Common.DesignCode != "ETAD" && !position.Common.DesignCode.Contains("EC2")))
            {
                calc.Left.cotTheta = position.Material.CotTheta;
                calc.Right.cotTheta = position.Material.CotTheta;
            }

            // Copied unchanged to both sides, like RhoL.
            calc.Left.TransversReinforcementOption = position.Material.TransversReinforcementOption;
            calc.Right.TransversReinforcementOption = position.Material.TransversReinforcementOption;

            // Lastobjekte
            calc.SupportType = position.Common.SupportType;


            // Ad is scaled by beff, so with RestrictedAt1m it always refers to a 1000 mm strip: 80
            // kN/m gives Ad = 80000.
            calc.Left.Ad = position.Loads.Left.VEd.Value(Lineload.kN_m) * beff / 1000 * 1000;
            calc.Right.Ad = position.Loads.Right.VEd.Value(Lineload.kN_m) * beff / 1000 * 1000;
            calc.Left.DistributedGdQd = position.Loads.Left.DistributedGdQd.Value(Distributedload.N_mm2);
            calc.Right.DistributedGdQd = position.Loads.Right.DistributedGdQd.Value(Distributedload.N_mm2);

            calc.Left.LoadOption = position.Loads.Left.LoadOption;
            calc.Right.LoadOption = position.Loads.Right.LoadOption;
            // Cleared before the switch, so each side keeps only the load group its own option
            // selects.
            calc.Left.LineGdQd = 0; calc.Right.LineGdQd = 0;
            calc.Left.LineA = 0; calc.Right.LineA = 0;
            calc.Left.PointGdQd = 0; calc.Right.PointGdQd = 0;
            calc.Left.PointA = 0; calc.Right.PointA = 0;
            calc.Left.PointB = 0; calc.Right.PointB = 0;

            // Bottom plates, single foundations and any slab type not listed keep zero line and
            // point loads.
            switch (position.Geometry.Slab.SlabType)
            {
                case SlabTyp.CastInSituSlab:
                case SlabTyp.PrefabricatedSlab:
                    // LineLoad
                    if (position.Loads.Left.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Left.LineGdQd = position.Loads.Left.LineGdQd.Value(Lineload.N_mm);
                        calc.Left.LineA = position.Loads.Left.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        calc.Left.PointGdQd = position.Loads.Left.PointGdQd.Value(Pointload.N);
                        calc.Left.PointA = position.Loads.Left.PointA.Value(Linear.mm);
                        calc.Left.PointB = position.Loads.Left.PointB.Value(Linear.mm);
                    }
                    // LineLoad
                    if (position.Loads.Right.LoadOption == ELoadOption.LineLoad)
                    {
                        calc.Right.LineGdQd = position.Loads.Right.LineGdQd.Value(Lineload.N_mm);
                        calc.Right.LineA = position.Loads.Right.LineA.Value(Linear.mm);
                    }
                    // Punktlast
                    else
                    {
                        calc.Right.PointGdQd = position.Loads.Right.PointGdQd.Value(Pointload.N);
                        calc.Right.PointA = position.Loads.Right.PointA.Value(Linear.mm);
                        calc.Right.PointB = position.Loads.Right.PointB.Value(Linear.mm);
                    }
                    break;
                case SlabTyp.BottomPlate:
                case SlabTyp.SingleFoundation:
                    break;
            }


            calc.ShearReinforcementInputType = position.Common.ShearReinforcementInputType;
            // Unlike the SIA paths, the required shear reinforcement is copied whatever
            // ShearReinforcementInputType says, so an entered value always reaches the
            // calculation.
            calc.Left.req_As_sw_m2 = position.Loads.Left.RequiredShearReinforcement.Value(Surface.mm2);
            calc.Right.req_As_sw_m2 = position.Loads.Right.RequiredShearReinforcement.Value(Surface.mm2);
            calc.Left.lA = position.Loads.Left.AreaLength.Value(Linear.mm);
            calc.Right.lA = position.Loads.Right.AreaLength.Value(Linear.mm);

            // Angabe aus Program
            int intSelect = (int)position.AnchorConfig.Da.Value(Linear.mm);

            // The truncated Da drives both the availability lookup and the flag switch. Values of
            // 0 or below pass 0.
            if (intSelect > 0)
            {
                AV.AnchorSpecification(intSelect);
            }
            else
            {
                AV.AnchorSpecification(0);
            }

            // Reset first, so a run with a listed value clears the automatic mode left by an
            // earlier run on the same object.
            calc.Left.IsdAauto = false;
            calc.Right.IsdAauto = false;

            // Same eight-flag mapping as in both SIA paths.
            switch (intSelect)
            {
                case 10:
                    calc.Set_select_dA(true, false, false, false, false, false, false, false);
                    break;
                case 12:
                    calc.Set_select_dA(false, true, false, false, false, false, false, false);
                    break;
                case 14:
                    calc.Set_select_dA(false, false, true, false, false, false, false, false);
                    break;
                case 16:
                    calc.Set_select_dA(false, false, false, true, false, false, false, false);
                    break;
                case 18:
                    calc.Set_select_dA(false, false, false, false, true, false, false, false);
                    break;
                case 20:
                    calc.Set_select_dA(false, false, false, false, false, true, false, false);
                    break;
                case 24:
                    calc.Set_select_dA(false, false, false, false, false, false, true, false);
                    break;
                case 25:
                    calc.Set_select_dA(false, false, false, false, false, false, false, true);
                    break;
                // Automatische wahl der Bolzen
                default:
                    // A value not listed, such as 0, turns on all flags except the seventh and
                    // marks both sides as automatic.
                    calc.Set_select_dA(true, true, true, true, true, true, false, true);
                    calc.Left.IsdAauto = true;
                    calc.Right.IsdAauto = true;
                    break;
            }
        }

        /// <summary>
        /// Zuordnung der Eingabewerte und den Calculations - ETANOR
        /// </summary>
        private void ETANOR_Assigment()
        {
            // Left and Right are cast to HDBSCalculationETANORCore with as. If either side is
            // another type, the cast gives null and setting the flags throws. The three aggregate
            // flags are copied unchanged from the material to both sides.
            HDBSCalculationETANOR calc = (designCodeCalculation as HDBSCalculationETANOR);

            // Fills every shared EC2 field first. The EC2 path casts designCodeCalculation to
            // HDBSCalculationEC2 with "as", so it only works if HDBSCalculationETANOR
            // derives from it; otherwise calc is null there and the first member access throws.
            // The aggregate flags below are set afterwards, on top of the EC2 values.
            EC2_Assignment();

            (calc.Left as HDBSCalculationETANORCore).IsMaximumAggregateSizeD_maxLittle16mm = position.Material.IsMaximumAggregateSizeD_maxLittle16mm;
            (calc.Left as HDBSCalculationETANORCore).IsCourseAggregateAmountLittle50Procent = position.Material.IsCourseAggregateAmountLittle50Procent;
            (calc.Left as HDBSCalculationETANORCore).IsSoftRockAsCoarseAggregate = position.Material.IsSoftRockAsCoarseAggregate;
            (calc.Right as HDBSCalculationETANORCore).IsMaximumAggregateSizeD_maxLittle16mm = position.Material.IsMaximumAggregateSizeD_maxLittle16mm;
            (calc.Right as HDBSCalculationETANORCore).IsCourseAggregateAmountLittle50Procent = position.Material.IsCourseAggregateAmountLittle50Procent;
            (calc.Right as HDBSCalculationETANORCore).IsSoftRockAsCoarseAggregate = position.Material.IsSoftRockAsCoarseAggregate;
        }
    }
}
