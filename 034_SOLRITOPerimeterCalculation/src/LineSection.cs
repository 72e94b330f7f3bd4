/*
 * Straight segment between a start point and an end point; its direction and length are computed
 * from the two points on each read, so changing either point changes both.
 */
using System.Drawing.Design;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation
{
	public class LineSection : ILineSection
	{
		#region Public Constructors
		
		public LineSection(double x1, double y1, double x2, double y2)
		{
			this.StartVector = new Vector2D(x1, y1);
			this.EndVector = new Vector2D(x2, y2);
		}
		public LineSection(Vector2D startVector, Vector2D endVector)
		{
			this.StartVector = startVector;
			this.EndVector = endVector;
		}
		
		#endregion //Public Constructors
		#region Public Properties
		
		public Vector2D StartVector {get; set;}
		public Vector2D EndVector {get; set;}

		/// <summary>
		/// Returns null, just as length returns 0, when either end point is null.
		/// </summary>
		public UnitVector2D DirectionVector
		{
			get
			{
				if (this.StartVector != null && this.EndVector != null)
					return new UnitVector2D(this.EndVector - this.StartVector);
				return null;
			}
		}
		
		public double length
		{
			get
			{
				if(this.StartVector != null && this.EndVector != null) 
					return (this.EndVector - this.StartVector).Length;
				return 0;
			}
		}
		
		#endregion //Public Properties
	}
}
