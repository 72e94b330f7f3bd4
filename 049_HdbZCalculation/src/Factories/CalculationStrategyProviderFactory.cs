using System.ComponentModel;
using SOLRITO.Contracts;
using HdbZ.Calculation.ServiceProvider;

namespace HdbZ.Calculation.Factories {
	/// <summary>
	/// Factory, welche <see cref="CalculationStrategyProvider"/> erstellt.
	/// </summary>
	public class CalculationStrategyProviderFactory {
		/// <summary>
		/// Erzeugt und gibt eine Instanz des <see cref="CalculationStrategyProvider"/> zurück.
		/// </summary>
		public static ICalculationStrategyProvider GetCalculationStrategyProvider(
			IApplicationService serviceContainer,
			INotifyPropertyChanged notifyPropertyChangedController) {
			// Each call creates a new provider, so instances are not shared between callers.
			return new CalculationStrategyProvider(serviceContainer, notifyPropertyChangedController);
		}
	}
}
