/*
 * Represents a circular arc by its center, radius and two points on the circle, and derives the
 * start and end angles from those points relative to the center. The swept angle follows the
 * Rotation direction, which both constructors set to Positive. The arc length is computed from
 * that swept angle, so changing a point, the center or Rotation changes Angle and length together.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing.Design;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation
{
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[DebuggerDisplay("Center = {CenterVector}; StartVector = {StartVector}; EndVector = {EndVector}; StartAngle = {StartAngle}°; EndAngle = {EndAngle}°; Radius = {Radius}")]
	public class ArcSection : IArcSection
	{
		#region Public Constructors
		
		/// <summary>
		/// Builds both end points from angles: each one starts at distance r to the right of the
		/// center and is then rotated about the center by its angle.
		/// </summary>
		public ArcSection(double mX, double mY, double r, double startAngle, double endAngle)
		{
			this.CenterVector = new Vector2D(mX, mY);
			this.Radius = r;

			this.StartVector = new Vector2D(r, 0);
			this.StartVector += this.CenterVector;
			this.StartVector.RotateAt(startAngle, this.CenterVector);

			this.EndVector = new Vector2D(r, 0);
			this.EndVector += this.CenterVector;
			this.EndVector.RotateAt(endAngle, this.CenterVector);
			this.Rotation = EMathDirection.Positive;
		}
		public ArcSection(
			Vector2D center, Vector2D startVector, Vector2D endVector, double r)
		{
			this.CenterVector = center;
			this.Radius = r;
			this.StartVector = startVector;
			this.EndVector = endVector;
			this.Rotation = EMathDirection.Positive;
		}
		
		#endregion //Public Constructors
		#region ISection Members
		
		/// <summary>
		/// Swept angle from start to end in the Rotation direction, reduced modulo 360; when the
		/// end lies behind the start, 360 is added so the sweep wraps around. Example: positive
		/// rotation, start 350 and end 10 give (10 + 360) - 350 = 20.
		/// </summary>
		public double Angle
		{
			get
			{
				switch (this.Rotation)
				{
					case EMathDirection.Positive:
						if(this.StartAngle <= this.EndAngle)
							return Math.Abs(this.EndAngle - this.StartAngle) % 360;
						else
							return Math.Abs((this.EndAngle + 360) - this.StartAngle) % 360;
					case EMathDirection.Negative:
						if (this.EndAngle <= this.StartAngle)
							return Math.Abs(this.StartAngle - this.EndAngle) % 360;
						else
							return Math.Abs((this.StartAngle + 360) - this.EndAngle) % 360;
					default:
						return Math.Abs(this.EndAngle - this.StartAngle) % 360;
				}
			}
		}
		public Vector2D CenterVector {get; set;}
		/// <summary>
		/// Start Vector of the circle arc section in centimeters.
		/// </summary>
		public Vector2D StartVector {get; set;}
		/// <summary>
		/// End vector of the circle arc section in centimeters.
		/// </summary>
		public Vector2D EndVector {get; set;}
		
		/// <summary>
		/// Arc section length.
		/// </summary>
		/// <value>
		/// The length.
		/// </value>
		public double length
		{
			get
			{
				// Circumference times the fraction of a full turn; radius 10 and Angle 90 give
				// about 15.71.
				return Math.PI * (2 * this.Radius) * this.Angle / 360;
			}
		}
		/// <summary>
		/// Radius of the circle arc in centimeters.
		/// </summary>
		public double Radius {get; set;}
		public EMathDirection Rotation {get; set;}
		
		#endregion //ISection Members
		#region Public Properties
		
		
		public double StartAngle
		{
			get
			{
				return (this.StartVector - this.CenterVector).Angle;
			}
		}
		public double EndAngle
		{
			get
			{
				return (this.EndVector - this.CenterVector).Angle;
			}
		}
		
		#endregion //Public Properties
	}
}
