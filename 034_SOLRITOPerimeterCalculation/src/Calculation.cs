/*
 * Builds a perimeter for a column model by choosing a shape strategy from the model's column and
 * edge type, letting it produce line and arc sections, and optionally cutting away the parts that
 * lie behind openings. Openings are handled one after another, and each trims the sections left by
 * the previous one between two rays from the origin that touch the opening. A second entry point
 * turns a finished perimeter into plastic shear stress distribution values through its own
 * strategy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace SOLRITO.Perimeter.Calculation
{
	internal class Calculation
	{
		#region Public Constructors

		public Calculation()
		{
		}

		#endregion Public Constructors

		#region Public Methods

		public IPerimeter CreatePerimeter(IPerimeterModel model, double ls, bool takeOpeningsIntoAccount = true)
		{
			// Models implementing IPerimeterModel_HDBZ_ua get the angular strategy family; all
			// others get the plain one.
			var perimeterStrategy =
				model is IPerimeterModel_HDBZ_ua
					? this.GetHDBZ_PerimeterStrategy(model)
					: this.GetSOLRITO_PerimeterStrategy(model);
			// A column and edge combination with no mapped strategy yields null here, and null is
			// returned, because opening handling stops on a null perimeter.
			var perimeter = perimeterStrategy?.CreatePerimeter(model, ls);

			if (takeOpeningsIntoAccount) this.AccountOpenings(model, ls, ref perimeter);

			return perimeter;
		}

		#endregion Public Methods

		#region Private Methods

		/// <summary>
		/// Maps column type and, for rectangles, circles and ovals, the edge type to a strategy;
		/// internal corners and wall ends ignore the edge type, and any unlisted value leaves null.
		/// </summary>
		private PerimeterStrategy_Base GetSOLRITO_PerimeterStrategy(IPerimeterModel model)
		{
			PerimeterStrategy_Base s = null;
			switch (model.ColumnType)
			{
				case EColumnType.Rectangle:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_RectangularInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							s = new PerimeterStrategy_RectangularEdge();
							break;
						}
						case EEdgeType.Corner:
						{
							s = new PerimeterStrategy_RectangularCorner();
							break;
						}
					}

					break;
				}
				case EColumnType.Circle:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_CircularInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							s = new PerimeterStrategy_CircularEdge();
							break;
						}
						case EEdgeType.Corner:
						{
							s = new PerimeterStrategy_CircularCorner();
							break;
						}
					}

					break;
				}
				case EColumnType.Oval:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_OvalInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							s = new PerimeterStrategy_OvalEdge();
							break;
						}
						case EEdgeType.Corner:
						{
							s = new PerimeterStrategy_OvalCorner();
							break;
						}
					}

					break;
				}
				case EColumnType.InternalCorner:
				{
					s = new PerimeterStrategy_InternalCorner();
					break;
				}
				case EColumnType.Wallend:
				{
					s = new PerimeterStrategy_Wallend();
					break;
				}
			}

			return s;
		}

		/// <summary>
		/// Same mapping as the plain selector but with the angular strategies; an oval with an edge
		/// or a corner gets no strategy and so returns null.
		/// </summary>
		private PerimeterStrategy_Base GetHDBZ_PerimeterStrategy(IPerimeterModel model)
		{
			PerimeterStrategy_Base s = null;
			switch (model.ColumnType)
			{
				case EColumnType.Rectangle:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_Angular_RectangularInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							s = new PerimeterStrategy_Angular_RectangularEdge();
							break;
						}
						case EEdgeType.Corner:
						{
							s = new PerimeterStrategy_Angular_RectangularCorner();
							break;
						}
					}

					break;
				}
				case EColumnType.Circle:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_Angular_CircularInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							s = new PerimeterStrategy_Angular_CircularEdge();
							break;
						}
						case EEdgeType.Corner:
						{
							s = new PerimeterStrategy_Angular_CircularCorner();
							break;
						}
					}

					break;
				}
				case EColumnType.Oval:
				{
					switch (model.EdgeType)
					{
						case EEdgeType.None:
						{
							s = new PerimeterStrategy_Angular_OvalInternal();
							break;
						}
						case EEdgeType.Edge:
						{
							break;
						}
						case EEdgeType.Corner:
						{
							break;
						}
					}

					break;
				}
				case EColumnType.InternalCorner:
				{
					s = new PerimeterStrategy_Angular_InternalCorner();
					break;
				}
				case EColumnType.Wallend:
				{
					s = new PerimeterStrategy_Angular_Wallend();
					break;
				}
			}

			return s;
		}

		private void AccountOpenings(IPerimeterModel model, double ls, ref IPerimeter perimeter)
		{
			if (perimeter == null) return;
			if (model.Openings.Count == 0) return;
			// Kept so the end of the method can check that cutting openings only shortened the
			// perimeter; a longer result throws.
			var perimeterLengthBefore = perimeter.length;
			var mPoint1 = new Vector2D();
			// Ray length is twice the column diagonal plus ls, so the rays reach well past the
			// column bounds; width 30, height 40 and ls 20 give (50 + 20) * 2 = 140.
			var dPerimeterRadius = (Math.Sqrt(Math.Pow(model.ColumnBounds.Width, 2) +
			                                  Math.Pow(model.ColumnBounds.Height, 2)) + ls) * 2;

			foreach (var opening in model.Openings)
			{
				Vector2D p1 = null;
				Vector2D p2 = null;
				// An opening with almost no depth is treated as a circle of diameter dx around the
				// opening's center.
				if (opening.dy < 0.01)
					VectorGeo.TangentToCircle(new Vector2D(), opening.Center, opening.dx / 2, out p1, out p2);
				else
					switch (model.DesignCode)
					{
						// For these design codes the tangent points may be widened so the cut is
						// at least as wide as a square of the same area.
						case "ETA":
						case "ETAD":
						case "ETAA":
						case "ETANOR":
						case "ETASWE":
						case "ETAFR":
						case "ETAIT":
						case "ETANL":
						case "ETAPL":
						case "ETAES":
						{
							this.Calculation_TangentToRectangleOpening(opening, ref p1, ref p2);
							break;
						}

						default:
							VectorGeo.TangentToRectangle(new Vector2D(), opening.Center.X - opening.dx / 2,
								opening.Center.Y - opening.dy / 2
								, opening.dx, opening.dy, out p1, out p2);
							break;
					}

				// If no tangents are found the method returns at once, keeping the cuts of earlier
				// openings and skipping the final length check.
				if (p1 == null || p2 == null) return;
				// Swapping puts the two points in a fixed orientation relative to the origin, so
				// the rays are passed to the trim calls in a consistent order.
				if (!VectorGeo.IsPointOnRightSide(mPoint1, p1, p2))
				{
					var s = p1;
					p1 = p2;
					p2 = s;
				}

				var perimeter2 = new Perimeter();
				var vectorB1 = p1 - mPoint1;
				var vectorB2 = p2 - mPoint1;
				// Each section either yields its trimmed pieces or, when the trim call returns
				// false, is copied unchanged into the new perimeter.
				foreach (var section in perimeter.Sections)
					if (section is IArcSection)
					{
						var arc = section as IArcSection;
						var newPoints = new Vector2D[6];
						// An arc can split into up to three pieces, given as start and end pairs
						// in the six slots; a null in a pair means no piece.
						if (VectorGeo.ArcTrimMidOrDelete(arc.CenterVector, arc.StartVector, arc.EndVector, mPoint1,
							vectorB1, dPerimeterRadius, mPoint1, vectorB2, dPerimeterRadius, out newPoints))
						{
							if (newPoints[0] != null && newPoints[1] != null)
							{
								var newArc = new ArcSection(arc.CenterVector, newPoints[0], newPoints[1], arc.Radius);
								// A piece whose swept angle exceeds the original arc by more than
								// 0.001 is dropped, which rejects a pair whose positive sweep runs
								// the long way around.
								if (newArc.Angle <= arc.Angle + 0.001) perimeter2.Sections.Add(newArc);
							}

							if (newPoints[2] != null && newPoints[3] != null)
							{
								var newArc = new ArcSection(arc.CenterVector, newPoints[2], newPoints[3], arc.Radius);
								if (newArc.Angle <= arc.Angle + 0.001) perimeter2.Sections.Add(newArc);
							}

							if (newPoints[4] != null && newPoints[5] != null)
							{
								var newArc = new ArcSection(arc.CenterVector, newPoints[4], newPoints[5], arc.Radius);
								if (newArc.Angle <= arc.Angle + 0.001) perimeter2.Sections.Add(newArc);
							}
						}
						else
						{
							perimeter2.Sections.Add(section);
						}
					}
					else
					{
						var line = section as ILineSection;
						var newPoints = new Vector2D[4];
						// A line can split into at most two pieces, held as pairs in the four
						// slots.
						if (VectorGeo.LineTrimMidOrDelete(line.StartVector, line.EndVector, mPoint1, vectorB1,
							dPerimeterRadius, mPoint1, vectorB2, dPerimeterRadius, out newPoints))
						{
							if (newPoints[0] != null && newPoints[1] != null)
								perimeter2.Sections.Add(
									new LineSection(newPoints[0], newPoints[1]));
							if (newPoints[2] != null && newPoints[3] != null)
								perimeter2.Sections.Add(
									new LineSection(newPoints[2], newPoints[3]));
						}
						else
						{
							perimeter2.Sections.Add(section);
						}
					}

				perimeter = perimeter2;
			}

			if (perimeter.length > perimeterLengthBefore)
				throw new Exception("An error has occurred in the determination of the round cut with openings!");
		}

		/// <summary>
		/// Finds the tangent points from the origin to a rectangular opening and, if the width
		/// across the opening between the tangent lines is below the square root of dx times dy,
		/// shifts both points along the bisector's normal by half the shortfall, writing into their
		/// X and Y. Example: dx 40 and dy 10 give a minimum of 20; a measured 14 shifts each point
		/// by 3.
		/// </summary>
		private void Calculation_TangentToRectangleOpening(IOpening opening, ref Vector2D nP1, ref Vector2D nP2)
		{
			VectorGeo.TangentToRectangle(new Vector2D(), opening.Center.X - opening.dx / 2,
				opening.Center.Y - opening.dy / 2
				, opening.dx, opening.dy, out nP1, out nP2);
			if (nP1 == null | nP2 == null) return;
			var mPointA1 = new Vector2D(nP1);
			var mPointA2 = new Vector2D(nP2);
			var vMB = VectorGeo.BisectorsOfAnAngle(mPointA1, mPointA2);
			// Takes the corner second nearest the origin; the measuring line runs through it at
			// right angles to the angle bisector.
			var p = new List<Vector2D>
			{
				new Vector2D(opening.Center.X - opening.dx / 2, opening.Center.Y - opening.dy / 2),
				new Vector2D(opening.Center.X + opening.dx / 2, opening.Center.Y - opening.dy / 2),
				new Vector2D(opening.Center.X - opening.dx / 2, opening.Center.Y + opening.dy / 2),
				new Vector2D(opening.Center.X + opening.dx / 2, opening.Center.Y + opening.dy / 2)
			}.OrderBy(v => v.Length).ToList()[1];
			var vNB = vMB.Normal;
			var mPointB2 = p + vNB;
			// C1 and C2 are where that measuring line meets the lines from the origin through the
			// two tangent points.
			var mPointC1 = VectorGeo.IntersectionLineLine(new Vector2D(), mPointA1, p, mPointB2);
			var mPointC2 = VectorGeo.IntersectionLineLine(new Vector2D(), mPointA2, p, mPointB2);
			var dDistance = (mPointC2 - mPointC1).Length;
			var dMinWidth = Math.Sqrt(opening.dx * opening.dy);
			if (dDistance < dMinWidth)
			{
				var dDeltaWidth = (dMinWidth - dDistance) / 2;
				var pS = new Vector2D(vNB);
				// The sign follows the orientation of the tangent points, and the two points are
				// shifted in opposite directions along the normal.
				if (!VectorGeo.IsPointOnRightSide(new Vector2D(), mPointA1, mPointA2)) dDeltaWidth *= -1;
				pS *= dDeltaWidth;

				var p1 = mPointC2 + pS;
				pS.Negate();
				var p2 = mPointC1 + pS;

				nP1.X = p2.X;
				nP1.Y = p2.Y;

				nP2.X = p1.X;
				nP2.Y = p1.Y;
			}
		}

		/// <summary>
		/// Creates a new strategy for each call and returns its result for the given perimeter.
		/// </summary>
		public IPlasticShearStessDistributionValues CreatePlasticShearStessDistributionValues(IPerimeter perimeter)
		{
			var strategy = new PlasticShearStessDistributionValuesStrategy();
			return strategy.Calculation(perimeter);
		}

		#endregion Private Methods
	}
}
