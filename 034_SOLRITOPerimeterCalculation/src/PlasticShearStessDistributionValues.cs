/*
 * Holds four settable numbers returned through IPlasticShearStessDistributionValues; it has no
 * logic of its own.
 */
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
	internal class PlasticShearStessDistributionValues: IPlasticShearStessDistributionValues
	{
		#region Public Constructors
		
		public PlasticShearStessDistributionValues() {}
		
		#endregion //Public Constructors
		#region Public Properties
		
		public double xs {get; set;}
		public double ys {get; set;}
		public double W1x { get; set; }
		public double W1y { get; set; }
		
		#endregion //Public Properties
	}
}
