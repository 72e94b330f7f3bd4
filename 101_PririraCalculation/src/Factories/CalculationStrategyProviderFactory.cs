using System.ComponentModel;
using SOLRITO.Contracts;

namespace Pririra.Calculation.Factories
{
    /// <summary>
    /// Hands out the provider of the lattice-girder (Pririra) calculation. The calculation service
    /// asks for it only while the PLUS service is enabled and allows FDB II.
    /// </summary>
    public class CalculationStrategyProviderFactory
    {
        public static ICalculationStrategyProvider GetCalculationStrategyProvider(IApplicationService serviceContainer, INotifyPropertyChanged notifyPropertyChangedController)
        {
            return new CalculationStrategyProvider();
        }
    }
}
