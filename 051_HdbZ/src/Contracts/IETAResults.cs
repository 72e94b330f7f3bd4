/*
 * A read-only result that extends IResults with load-increase results, beta factors, inner and
 * outer perimeter results typed by PerimeterType, dynamic values and l_bar lengths. Every member
 * is get-only.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.EnumDictionary;

namespace HdbZ.Contracts
{
    public interface IETAResults: IResults, ICalculationResult, ICalculationErrorResult, IReinforcementRatioResult
    {        

        IETALoadIncreaseResults LoadIncreaseResults { get; }

        double BetaFactor { get; }

        double BetaRed { get; }

        double VEd_x_BetaFactor { get; }

        PerimeterType PerimeterType { get; }

        /// <summary>
        /// Both perimeter results are generic over PerimeterType, the same type that the
        /// PerimeterType property returns.
        /// </summary>
        IInnerPerimeterResultETA<PerimeterType> InnerPerimeter { get; }

        IOuterPerimeterResultETA<PerimeterType> OuterPerimeter { get; }

        double d_crit { get; }

        double kappa { get; }

        double VRdmax_u0 { get; }

        double ShearSlenderness { get; }

        /// <summary>
        /// Formula strings sit next to their values: VRdmax_u0 here, and the four l_bar values
        /// further down.
        /// </summary>
        string VRdmax_u0_Formula { get; }

        bool IsDynamicsCalculated { get; }

        double DynUCritValue1 { get; }

        double DynUCritValue2 { get; }

        double DynUaValue1 { get; }

        double DynUaValue2 { get; }

        double MinRho_NA9_3_1_1 { get; }

        bool IsUaRequired { get; }

        QdynBasis BaseDyn { get; }

        double BetaDynRed { get; }

        EDecisiveCalculation DecisiveReinforcement { get; }

        /// <summary>
        /// VRdcs comes with a pre-factor and a total, and VRdMaxPreFactor is listed beside them.
        /// </summary>
        double VRdcs { get; }
        double VRdcs_PreFactorVRdc { get; }
        double VRdcs_total { get; }
        double VRdMaxPreFactor { get; }
        double VEd_DIV_AF { get; }
        double u05d { get; }
        double AswMin10d_req { get; }
        double AswMin10d_prov { get; }
        double vRdc_HDBZ_m2 { get; }
        double VRdc_HDBZ_AddDeltaVEd { get; }

        /// <summary>
        /// The l_bar members come in x and y pairs, each with a Slablength variant and a matching
        /// formula string.
        /// </summary>
        bool IsSpecialConstruction { get; }
        double l_bar_x { get; }
        double l_bar_y { get; }
        string l_bar_x_Formula { get; }
        string l_bar_y_Formula { get; }
        double l_bar_x_Slablength { get; }
        double l_bar_y_Slablength { get; }
        string l_bar_x_Slablength_Formula { get; }
        string l_bar_y_Slablength_Formula { get; }

    }
}
