/*
 * Builds a closed perimeter around a ring of positions. Each position's two perimeter points are
 * pushed outward along its direction and then joined up. Collisions are flagged, and the result is
 * trimmed for blade columns.
 */
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Math;
using System;
using System.Linq;

namespace SOLRITO.Perimeter.Calculation
{
	internal class PerimeterStrategy_Angular_RectangularInternal : PerimeterStrategy_Angular_Base
	{
		public PerimeterStrategy_Angular_RectangularInternal()
		{

		}

		/// <summary>
		/// Expects the model to implement IPerimeterModel_HDBZ_ua. Each position adds its own
		/// offset segment plus a connector to the first point of the next position.
		/// </summary>
		public override IPerimeter CreatePerimeter(IPerimeterModel model)
		{
			Perimeter perimeter = new Perimeter();
			IPerimeterModel_HDBZ_ua model_ua = model as IPerimeterModel_HDBZ_ua;
			LineSection lineSection;

			for (int i = 0; i < model_ua.hDBZPositions.Count; i++)
			{
				// Wraps the last position back to the first, so the outline closes. With four
				// positions, i = 3 pairs with j = 0.
				int j = (i + 1) % model_ua.hDBZPositions.Count;

				Vector2D iOffset = model_ua.hDBZPositions[i].Direction * model_ua.DistanceToUout;
				Vector2D jOffset = model_ua.hDBZPositions[j].Direction * model_ua.DistanceToUout;

				Vector2D point_i1 = model_ua.hDBZPositions[i].PerimeterPoint1 + iOffset;
				Vector2D point_i2 = model_ua.hDBZPositions[i].PerimeterPoint2 + iOffset;
				Vector2D point_j1 = model_ua.hDBZPositions[j].PerimeterPoint1 + jOffset;

				lineSection = new LineSection(point_i1.X, point_i1.Y, point_i2.X, point_i2.Y);
				perimeter.Sections.Add(lineSection);

				lineSection = new LineSection(point_i2.X, point_i2.Y, point_j1.X, point_j1.Y);
				perimeter.Sections.Add(lineSection);

				// Compares the original and offset points of positions i and j. A single hit sets
				// HasCollisions, and nothing in this loop clears it again.
				if (CollisionCheck(model_ua.hDBZPositions[i].PerimeterPoint1, point_i1, 
					               model_ua.hDBZPositions[i].PerimeterPoint2, point_i2,
					               model_ua.hDBZPositions[j].PerimeterPoint1, point_j1,
					               model_ua.hDBZPositions[j].PerimeterPoint2, model_ua.hDBZPositions[j].PerimeterPoint2 + jOffset))
					perimeter.HasCollisions = true;

			}

			RectangleModel rectangleModel = model_ua.BaseModel as RectangleModel;
			if (rectangleModel != null && rectangleModel.IsBladeColumn)
			{
				Vector2D maxXYVlueVector = new Vector2D();
				Vector2D minXYValueVector = new Vector2D();


				// Takes the bounding box of the line sections only. An empty section list would
				// make Max and Min throw, so at least one position is needed.
				maxXYVlueVector.X = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.X, n.EndVector.X));
				maxXYVlueVector.Y = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.Y, n.EndVector.Y));
				minXYValueVector.X = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.X, n.EndVector.X));
				minXYValueVector.Y = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.Y, n.EndVector.Y));

				// Measures how far the outline reaches past the rectangle's half-size. Example:
				// max |X| of 30 with x of 40 gives xDistance = 30 - 20 = 10. The larger of the two
				// axis distances goes to the trims.
				var xDistance = Math.Max(Math.Abs(maxXYVlueVector.X), Math.Abs(minXYValueVector.X)) - rectangleModel.x / 2d;
				var yDistance = Math.Max(Math.Abs(maxXYVlueVector.Y), Math.Abs(minXYValueVector.Y)) - rectangleModel.y / 2d;

				var result = Math.Max(xDistance, yDistance);

				if (rectangleModel.aIsBladeColumn)
				{
					perimeter = TrimBladeColumnX(rectangleModel, result, perimeter);
				}
				if (rectangleModel.bIsBladeColumn)
				{
					perimeter = TrimBladeColumnY(rectangleModel, result, perimeter);
				}

			}

			return perimeter;
		}
	}
}
