/*
 * Public entry for building perimeters and shear stress values: both calls go to one shared static
 * Calculation instance, which holds no fields and so keeps no state between calls.
 */
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;

namespace SOLRITO.Perimeter.Calculation
{
	public static class PerimeterFactory
	{
		#region Public Methods

		public static IPerimeter CreatePerimeter(IPerimeterModel model, double ls, bool takeOpeningsIntoAccount = true)
		{
			return calculation.CreatePerimeter(model, ls, takeOpeningsIntoAccount);
		}

		public static IPlasticShearStessDistributionValues CreatePlasticShearStessDistributionValues(
			IPerimeter perimeter)
		{
			return calculation.CreatePlasticShearStessDistributionValues(perimeter);
		}

		#endregion Public Methods
		#region Private Fields
		
		private static readonly Calculation calculation = new Calculation();
		
		#endregion
	}
}
