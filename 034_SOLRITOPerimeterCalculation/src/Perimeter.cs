using System.Collections.Generic;
using System.Linq;
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
	/// <summary>
	/// An ordered list of line and arc pieces. The total length is the sum of the piece lengths.
	/// </summary>
	internal class Perimeter : IPerimeter
	{
		#region Public Constructors
		
		public Perimeter() {}
		#endregion //Public Constructors
		#region IGeometrie Members
		
		public List<ISection> Sections {get;} = new List<ISection>();
		
		
		/// <summary>
		/// Gets the total length of the perimeter
		/// </summary>
		/// <value>
		/// The length.
		/// </value>
		public double length
		{
			get
			{
				// This is worked out again on each read, so it follows later changes to the
				// pieces, and it is 0 when there are no pieces.
				return Sections.Sum(n => n.length);
			}
		}

		public bool HasCollisions { get; set; }

		#endregion //IGeometrie Members
	}
}
