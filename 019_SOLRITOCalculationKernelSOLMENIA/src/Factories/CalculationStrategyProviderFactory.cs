/*
 * Builds the kernel's strategy provider by passing the given service container directly to a new
 * CalculationStrategyProvider on each call.
 */
using SOLRITO.Calculation.Kernel.SOLMENIA;
using SOLRITO.Contracts;
namespace SOLRITO.Calculation.Kernel.SOLMENIA.Factories
{
    public class CalculationStrategyProviderFactory
    {
        public static ICalculationStrategyProvider GetCalculationStrategyProvider(IApplicationService serviceContainer)
        {
            return new CalculationStrategyProvider(serviceContainer);
        }
    }
}
