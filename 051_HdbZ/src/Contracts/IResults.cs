/*
 * The base result: whether reinforcement is required, plus the arrangement, with error reporting.
 */
using SOLRITO.Contracts;

namespace HdbZ.Contracts
{
    public interface IResults:  ICalculationResult, ICalculationErrorResult
    {
        bool IsReinforcementRequired { get; }
        IHDBZArrangement Arrangement { get; }
    }
}
