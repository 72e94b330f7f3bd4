/*
 * Computes a perimeter's centroid and two section moduli from its line and arc sections, treating
 * each section as a weighted length. Calculation first fills xs and ys with the length-weighted
 * average of the section centroids. It then fills W1x and W1y by summing each section's length
 * times its absolute distance from the horizontal and vertical axes through that centroid. Before
 * summing, each section is trimmed against those axes with VectorGeo so that pieces on each side
 * are weighted separately. Arc centroids come from the same closed-form radius-and-angle formula
 * in two places.
 */
using System;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation;

internal class PlasticShearStessDistributionValuesStrategy
{
	public PlasticShearStessDistributionValuesStrategy()
	{
	}

	/// <summary>
	/// The centroid step must run first, because both modulus lambdas and the axis lines read
	/// results.xs and results.ys.
	/// </summary>
	public IPlasticShearStessDistributionValues Calculation(IPerimeter perimeter)
	{
		PlasticShearStessDistributionValues plasticShearStessDistributionValues = new PlasticShearStessDistributionValues();
		Calculation_Centroid(perimeter, plasticShearStessDistributionValues);
		Calculation_ModulusOfSection(perimeter, plasticShearStessDistributionValues);
		return plasticShearStessDistributionValues;
	}

	/// <summary>
	/// Divides the sum of length times centroid coordinate over all sections by the total perimeter
	/// length.
	/// </summary>
	private void Calculation_Centroid(IPerimeter perimeter, PlasticShearStessDistributionValues results)
	{
		double num = 0.0;
		double num2 = 0.0;
		foreach (ISection section in perimeter.Sections)
		{
			// Any section that is not an ILineSection is cast to IArcSection and handled as an
			// arc.
			if (!(section is ILineSection))
			{
				IArcSection arcSection = section as IArcSection;
				// Gives the distance from the arc's centre to its centroid, with Angle in degrees:
				// 2R²·sin(θ/2)/L. For a semicircle with R = 1, θ = 180 and L = π, this is 2/π ≈
				// 0.637.
				double num3 = 2.0 * Math.Pow(arcSection.Radius, 2.0) * Math.Sin(arcSection.Angle / 2.0 * Math.PI / 180.0) / arcSection.length;
				// The centroid lies on the bisector of the start and end radii, so the normalized
				// bisector is scaled to that distance and added to the centre.
				Vector2D vector2D = VectorGeo.BisectorsOfAnAngle(arcSection.StartVector - arcSection.CenterVector, arcSection.EndVector - arcSection.CenterVector);
				vector2D.Normalize();
				vector2D *= num3;
				Vector2D vector2D2 = arcSection.CenterVector + vector2D;
				num += arcSection.length * vector2D2.X;
				num2 += arcSection.length * vector2D2.Y;
				continue;
			}
			ILineSection lineSection = section as ILineSection;
			// A straight segment's centroid is its midpoint.
			Vector2D vector2D3 = lineSection.StartVector + (lineSection.EndVector - lineSection.StartVector) / 2.0;
			num += lineSection.length * vector2D3.X;
			num2 += lineSection.length * vector2D3.Y;
		}
		// A zero perimeter length makes these divisions produce non-finite doubles.
		results.xs = num / perimeter.length;
		results.ys = num2 / perimeter.length;
	}

	private void Calculation_ModulusOfSection(IPerimeter perimeter, PlasticShearStessDistributionValues results)
	{
		// Takes a two-point segment and returns its length times the absolute X or Y offset of its
		// midpoint from the centroid. If isCenterXElseCenterY is true, X is used.
		Func<Vector2D[], bool, double> LineModulusOfSection = delegate(Vector2D[] newLines, bool isCenterXElseCenterY)
		{
			Vector2D vector2D = newLines[1] - newLines[0];
			Vector2D vector2D2 = newLines[0] + vector2D / 2.0;
			vector2D2.Translate(0.0 - results.xs, 0.0 - results.ys);
			return vector2D.Length * Math.Abs(isCenterXElseCenterY ? vector2D2.X : vector2D2.Y);
		};
		// newArcs holds up to two sub-arcs as point pairs (0,1) and (2,3). A pair with a null end
		// is skipped, and each remaining sub-arc adds its length times its centroid's absolute
		// offset.
		Func<Vector2D, double, Vector2D[], bool, double> ArcModulusOfSection = delegate(Vector2D centerVector, double radius, Vector2D[] newArcs, bool isCenterXElseCenterY)
		{
			double num = 0.0;
			if (newArcs[0] != null && newArcs[1] != null)
			{
				ArcSection arc = new ArcSection(centerVector, newArcs[0], newArcs[1], radius);
				Vector2D vector2D = Arc_Centroid(arc);
				vector2D.Translate(0.0 - results.xs, 0.0 - results.ys);
				num += arc.length * Math.Abs(isCenterXElseCenterY ? vector2D.X : vector2D.Y);
			}
			if (newArcs[2] != null && newArcs[3] != null)
			{
				ArcSection arc2 = new ArcSection(centerVector, newArcs[2], newArcs[3], radius);
				Vector2D vector2D2 = Arc_Centroid(arc2);
				vector2D2.Translate(0.0 - results.xs, 0.0 - results.ys);
				num += arc2.length * Math.Abs(isCenterXElseCenterY ? vector2D2.X : vector2D2.Y);
			}
			return num;
		};
		double num = 0.0;
		double num2 = 0.0;
		// The horizontal axis passes through y = ys with direction (1,0), and the vertical axis
		// through x = xs with direction (0,1). Their base points are offset by the perimeter
		// length so that they lie well outside the shape.
		Vector2D vector2D = new Vector2D(0.0 - perimeter.length, results.ys);
		Vector2D vector2D2 = new Vector2D(1.0, 0.0);
		Vector2D point1D = new Vector2D(results.xs, 0.0 - perimeter.length);
		Vector2D vector2D3 = new Vector2D(0.0, 1.0);
		// These buffers are passed by ref and reused for every section and both axes.
		Vector2D[] array = new Vector2D[2];
		Vector2D[] array2 = new Vector2D[4];
		foreach (ISection section in perimeter.Sections)
		{
			if (!(section is ILineSection))
			{
				IArcSection arcSection = section as IArcSection;
				// If trimming against the vertical axis succeeds, the right-side and then the
				// left-side pieces are each weighted by their own distance.
				if (VectorGeo.ArcTrimRight(arcSection.CenterVector, arcSection.StartVector, arcSection.EndVector, point1D, vector2D3, ref array2))
				{
					num += ArcModulusOfSection(arcSection.CenterVector, arcSection.Radius, array2, arg4: true);
					VectorGeo.ArcTrimLeft(arcSection.CenterVector, arcSection.StartVector, arcSection.EndVector, point1D, vector2D3, ref array2);
					num += ArcModulusOfSection(arcSection.CenterVector, arcSection.Radius, array2, arg4: true);
				}
				else
				{
					// If the arc is not split, the whole arc contributes at its centroid.
					Vector2D vector2D4 = Arc_Centroid(arcSection);
					vector2D4.Translate(0.0 - results.xs, 0.0 - results.ys);
					num += arcSection.length * Math.Abs(vector2D4.X);
				}
				if (VectorGeo.ArcTrimRight(arcSection.CenterVector, arcSection.StartVector, arcSection.EndVector, vector2D, vector2D2, ref array2))
				{
					num2 += ArcModulusOfSection(arcSection.CenterVector, arcSection.Radius, array2, arg4: false);
					VectorGeo.ArcTrimLeft(arcSection.CenterVector, arcSection.StartVector, arcSection.EndVector, vector2D, vector2D2, ref array2);
					num2 += ArcModulusOfSection(arcSection.CenterVector, arcSection.Radius, array2, arg4: false);
				}
				else
				{
					Vector2D vector2D5 = Arc_Centroid(arcSection);
					vector2D5.Translate(0.0 - results.xs, 0.0 - results.ys);
					num2 += arcSection.length * Math.Abs(vector2D5.Y);
				}
				continue;
			}
			ILineSection lineSection = section as ILineSection;
			if (VectorGeo.LineTrimRight(lineSection.StartVector, lineSection.EndVector, point1D, vector2D3, ref array))
			{
				num += LineModulusOfSection(array, arg2: true);
				VectorGeo.LineTrimLeft(lineSection.StartVector, lineSection.EndVector, point1D, vector2D3, ref array);
				num += LineModulusOfSection(array, arg2: true);
			}
			else
			{
				// Example: with xs = 0, a line from (1,0) to (3,0) has its midpoint at x = 2 and
				// length 2, so it adds 4 to num.
				Vector2D vector2D6 = lineSection.StartVector + (lineSection.EndVector - lineSection.StartVector) / 2.0;
				vector2D6.Translate(0.0 - results.xs, 0.0 - results.ys);
				num += lineSection.length * Math.Abs(vector2D6.X);
			}
			if (VectorGeo.LineTrimRight(lineSection.StartVector, lineSection.EndVector, vector2D, vector2D2, ref array))
			{
				num2 += LineModulusOfSection(array, arg2: false);
				VectorGeo.LineTrimLeft(lineSection.StartVector, lineSection.EndVector, vector2D, vector2D2, ref array);
				num2 += LineModulusOfSection(array, arg2: false);
			}
			else
			{
				Vector2D vector2D7 = lineSection.StartVector + (lineSection.EndVector - lineSection.StartVector) / 2.0;
				vector2D7.Translate(0.0 - results.xs, 0.0 - results.ys);
				num2 += lineSection.length * Math.Abs(vector2D7.Y);
			}
		}
		// Distances in Y, which are measured from the horizontal axis, go to W1x, and distances in
		// X go to W1y.
		results.W1x = num2;
		results.W1y = num;
	}

	/// <summary>
	/// Returns the arc centroid by the same formula as in Calculation_Centroid, with the angle in
	/// degrees.
	/// </summary>
	private Vector2D Arc_Centroid(IArcSection arc)
	{
		double num = 2.0 * Math.Pow(arc.Radius, 2.0) * Math.Sin(arc.Angle / 2.0 * Math.PI / 180.0) / arc.length;
		Vector2D vector2D = VectorGeo.BisectorsOfAnAngle(arc.StartVector - arc.CenterVector, arc.EndVector - arc.CenterVector);
		vector2D.Normalize();
		vector2D *= num;
		return arc.CenterVector + vector2D;
	}
}
