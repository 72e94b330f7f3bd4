/*
 * Trims wall-end perimeters for blade columns, using wall thickness and length of influence where
 * a rectangle would use its sides. CheckBladeColumn measures how far the outline reaches past the
 * wall's half-sizes. It passes the larger overshoot to the X and/or Y trim, and each trim cuts on
 * both sides of the origin.
 */
using System;
using HdbZ.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System.Linq;

namespace SOLRITO.Perimeter.Calculation
{
	internal class PerimeterStrategy_Angular_Wallend : PerimeterStrategy_Angular_RectangularEdge
	{
		public PerimeterStrategy_Angular_Wallend()
		{

		}

		/// <summary>
		/// Returns the perimeter unchanged unless the base model is a WallendModel marked as a
		/// blade column. Both the a and b flags can apply, in which case the Y trim works on the
		/// result of the X trim.
		/// </summary>
		protected override Perimeter CheckBladeColumn(Perimeter perimeter, IPerimeterModel_HDBZ_ua model_ua)
		{
			WallendModel model = model_ua.BaseModel as WallendModel;

			if (model != null && model.IsBladeColumn)
			{
				Vector2D maxXYVlueVector = new Vector2D();
				Vector2D minXYValueVector = new Vector2D();

				maxXYVlueVector.X = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.X, n.EndVector.X));
				maxXYVlueVector.Y = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.Y, n.EndVector.Y));
				minXYValueVector.X = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.X, n.EndVector.X));
				minXYValueVector.Y = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.Y, n.EndVector.Y));

				var xDistance = Math.Max(Math.Abs(maxXYVlueVector.X), Math.Abs(minXYValueVector.X)) - model.Wallthickness / 2d;
				var yDistance = Math.Max(Math.Abs(maxXYVlueVector.Y), Math.Abs(minXYValueVector.Y)) - model.LengthOfInfluence / 2d;

				var result = Math.Max(xDistance, yDistance);

				if (model.aIsBladeColumn)
				{
					perimeter = TrimBladeColumnX(model, result, perimeter);
				}
				if (model.bIsBladeColumn)
				{
					perimeter = TrimBladeColumnY(model, result, perimeter);
				}
			}
			return perimeter;
		}

		protected Perimeter TrimBladeColumnX(WallendModel model, Double ls, Perimeter perimeter)
		{
			var startVector = new Vector2D();

			// Example: Wallthickness 30, ReducedWallthickness 20, LengthOfInfluence 100 and ls 10
			// give offsets (-5, 60) and (5, 60). After negation they become (5, -60) and (-5,
			// -60), so the same cut is made on the opposite side.
			var addedHalfWall = Math.Abs(model.Wallthickness - model.ReducedWallthickness) / 2d;
			var length = model.LengthOfInfluence / 2d;

			var offsetVector_Left = new Vector2D(-addedHalfWall, length + ls);
			var offsetVector_Right = new Vector2D(addedHalfWall, length + ls);

			perimeter = Trim(perimeter, startVector, offsetVector_Left, offsetVector_Right);

			offsetVector_Left.Negate();
			offsetVector_Right.Negate();

			perimeter = Trim(perimeter, startVector, offsetVector_Left, offsetVector_Right);

			return perimeter;
		}

		protected Perimeter TrimBladeColumnY(WallendModel model, Double ls, Perimeter perimeter)
		{
			var startVector = new Vector2D();

			var addedHalfWall = Math.Abs(model.Wallthickness - model.ReducedWallthickness) / 2d;
			// Works like the X trim turned a quarter: the offsets sit at x = -(LengthOfInfluence/2
			// + ls) with y = ±addedHalfWall. Negation mirrors them to the positive x side.
			var lenght = model.LengthOfInfluence / 2d + ls;

			var top_offsetVector = new Vector2D(-lenght, -addedHalfWall);
			var bottom_offsetVector = new Vector2D(-lenght, addedHalfWall);

			perimeter = Trim(perimeter, startVector, top_offsetVector, bottom_offsetVector);

			top_offsetVector.Negate();
			bottom_offsetVector.Negate();

			perimeter = Trim(perimeter, startVector, top_offsetVector, bottom_offsetVector);

			return perimeter;
		}

	}
}
