/*
 * Combines seismic and static IETAResults into one result with error reporting.
 */
using SOLRITO.Contracts;

namespace HdbZ.Contracts
{
    public interface IETADResults: ICalculationResult, ICalculationErrorResult
    {
        IETAResults SeismicResults { get; }

        IETAResults StaticResults { get; }
    }
}
