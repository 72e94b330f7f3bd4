/*
 * Builds the perimeter around a circle model at a corner: two straight sections along the edges,
 * joined by an arc of radius Radius + ls centred on the origin. The top-left corner is computed
 * directly, with a separate path when either edge is slanted. The other three corners reuse it and
 * then reflect or rotate the sections with a matrix. The mirrored cases negate the edge angles on
 * the shared model before the call and restore them afterward, so the model is altered while the
 * top-left shape is built.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System;
using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_CircularCorner : PerimeterStrategy_Base
    {
        public PerimeterStrategy_CircularCorner()
        {
        }

        /// <summary>
        /// Returns null unless the model is a CircleModel of type Corner with a matching
        /// pair of edge directions. Every corner is built by mirroring the top-left case.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model,double ls)
        {
            CircleModel circleModel = model as CircleModel;
            
            if (circleModel == null || circleModel.EdgeType != EEdgeType.Corner)
            {
                return null;
            }

            // Maps edge directions to corners: EdgeX Positive with EdgeY Negative is top left,
            // both Positive is top right, both Negative is bottom left, and EdgeX Negative with
            // EdgeY Positive is bottom right. A corner model missing either edge returns null.
            if (circleModel.EdgeX != null && circleModel.EdgeY != null
                && circleModel.EdgeX.Direction == EMathDirection.Positive
                && circleModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerTopLeft(circleModel, ls);
            }

            if (circleModel.EdgeX != null && circleModel.EdgeY != null
                && circleModel.EdgeX.Direction == EMathDirection.Positive
                && circleModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerTopRight(circleModel, ls);
            }

            if (circleModel.EdgeY != null && circleModel.EdgeX != null
                && circleModel.EdgeX.Direction == EMathDirection.Negative
                && circleModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerBottomLeft(circleModel, ls);
            }

            if (circleModel.EdgeY != null && circleModel.EdgeX != null
                && circleModel.EdgeX.Direction == EMathDirection.Negative
                && circleModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerBottomRight(circleModel, ls);
            }

            return null;
		}

        private IPerimeter CreatePerimeter_CornerTopLeft(CircleModel model, double ls)
        {
			// Counts both edges as straight while their angles stay at or below 0.1 in absolute
			// value; anything larger takes the slanted construction.
			if (Math.Abs(model.EdgeX.Angle) > 0.1 || Math.Abs(model.EdgeY.Angle) > 0.1)
			{
				return CreatePerimeter_SlantingCornerTopLeft(model, ls);
			}
			else
			{

				Perimeter perimeter = new Perimeter();
				var radius = model.Radius;

				// Example: Radius 20, ls 5 and EdgeY.r 10 give a horizontal line from (-30, -25)
				// to (0, -25). Next comes an arc of radius 25 with angle arguments 270 and 0, then
				// a vertical line from (25, 0) to (25, 20 + EdgeX.r).
				var offsetY = -(radius + ls);
				LineSection lineSection = new LineSection(
										-radius - model.EdgeY.r,
										offsetY,
										0d,
										offsetY);
				perimeter.Sections.Add(lineSection);

				var arcSection = new ArcSection(0d, 0d, radius + ls, 270, 0);
				perimeter.Sections.Add(arcSection);

				var offsetX = radius + ls;
				lineSection = new LineSection(offsetX, 0,
											offsetX, radius + model.EdgeX.r);
				perimeter.Sections.Add(lineSection);

				return perimeter;
			}
        }

		private IPerimeter CreatePerimeter_SlantingCornerTopLeft(CircleModel model, double ls)
		{
			Perimeter result = new Perimeter();
			var radius = model.Radius;

			var rOrigin = new Vector2D();
			// Starts the first edge line at (-radius - |EdgeY.r|, 0) running toward increasing y,
			// then rotates it about that start point by EdgeY.Angle.
			var lineSectionOffset1 = new Vector2D(-radius - Math.Abs(model.EdgeY.r), 0);
			var lineSection1Vector2 = new Vector2D(-radius - Math.Abs(model.EdgeY.r), 100);
			lineSection1Vector2.RotateAt(model.EdgeY.Angle, lineSectionOffset1);
			UnitVector2D directionLine1 = new UnitVector2D(lineSection1Vector2 - lineSectionOffset1);
			

			// Finds plumbPt1, the foot of the perpendicular from the origin. originalOffset ends
			// up equal to -plumbPt1, so endV1 = -directionLine1 * (ls + radius) lies on the arc
			// and the section stands perpendicular to the edge. With zero angle this gives (-(r +
			// |EdgeY.r|), -(ls + r)) to (0, -(ls + r)), the same line as the straight case.
			Vector2D plumbPt1 = VectorGeo.GetPlumbPointOnLine(lineSectionOffset1, lineSection1Vector2, rOrigin);
			Vector2D originalOffset = new Vector2D(plumbPt1);
			originalOffset.Normalize();
			originalOffset.Negate();
			originalOffset *= plumbPt1.Length;
			var startV1 = plumbPt1 - directionLine1 * (ls + radius);
			var endV1 = startV1 + originalOffset;
			LineSection lineSection1 = new LineSection(startV1.X, startV1.Y, endV1.X, endV1.Y);

			result.Sections.Add(lineSection1);
			var lineSectionOffset2 = new Vector2D(0, radius + Math.Abs(model.EdgeX.r));
			var lineSection2Vector2 = new Vector2D(100, radius + Math.Abs(model.EdgeX.r));
			lineSection2Vector2.RotateAt(model.EdgeX.Angle, lineSectionOffset2);
			UnitVector2D directionLine2 = new UnitVector2D(lineSection2Vector2 - lineSectionOffset2);

			Vector2D plumbPt2 = VectorGeo.GetPlumbPointOnLine(lineSectionOffset2, lineSection2Vector2, rOrigin);
			originalOffset = new Vector2D(plumbPt2);
			originalOffset.Normalize();
			originalOffset.Negate();
			originalOffset *= plumbPt2.Length;
			// Builds the second line like the first, along the rotated top edge. It starts at the
			// far end and finishes on the arc at directionLine2 * (ls + radius).
			startV1 = plumbPt2 + directionLine2 * (ls + radius);
			endV1 = startV1 + originalOffset;
			LineSection lineSection2 = new LineSection(startV1.X, startV1.Y, endV1.X, endV1.Y);

			result.Sections.Add(lineSection2);

			// Runs the arc between the angles of the two lines' end points, both at distance
			// radius + ls from the origin. Sections are added in the order line, line, arc, unlike
			// the straight case.
			ArcSection arcSection = new ArcSection(0, 0, radius + ls, lineSection1.EndVector.Angle, lineSection2.EndVector.Angle);
			result.Sections.Add(arcSection);


			return result;
		}

		private IPerimeter CreatePerimeter_CornerTopRight(CircleModel model, double ls)
        {
            // A reflection turns a rotation by an angle into one by its negative. So the angles
            // are negated before the top-left shape is built and restored afterward.
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            IPerimeter result = this.CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            // Reflects across the Y axis (x becomes -x), applied through TransformVector2D to
            // every line and arc vector.
            Matrix translationMatrix = new Matrix(-1d, 0d, 0d, 1d, 0d, 0d);
            foreach (ISection section in result.Sections)
            {
                if (section is ILineSection)
                {
                    ILineSection lineSection = section as ILineSection;
                    translationMatrix.TransformVector2D(lineSection.DirectionVector);
                    translationMatrix.TransformVector2D(lineSection.StartVector);
                    translationMatrix.TransformVector2D(lineSection.EndVector);
                }
                else if (section is IArcSection)
                {
                    IArcSection s = section as IArcSection;
                    translationMatrix.TransformVector2D(s.CenterVector);
                    translationMatrix.TransformVector2D(s.StartVector);
                    translationMatrix.TransformVector2D(s.EndVector);
                   
                    // A reflection reverses an arc's sense of rotation. Swapping start and end
                    // keeps the arc running the same way it did before the mirror.
                    double tempX = s.StartVector.X;
                    double tempY = s.StartVector.Y;
                    s.StartVector.X = s.EndVector.X;
                    s.StartVector.Y = s.EndVector.Y;
                    s.EndVector.X = tempX;
                    s.EndVector.Y = tempY;
                }
            }
            return result;
        }

        private IPerimeter CreatePerimeter_CornerBottomLeft(CircleModel model, double ls)
        {
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            IPerimeter result = this.CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;

            // Reflects across the X axis (y becomes -y). The angle negation and the arc start/end
            // swap follow the same reasoning as the top-right case.
            Matrix translationMatrix = new Matrix(1d, 0d, 0d, -1d, 0d, 0d);
            foreach (ISection section in result.Sections)
            {
                if (section is ILineSection)
                {
                    ILineSection lineSection = section as ILineSection;
                    translationMatrix.TransformVector2D(lineSection.DirectionVector);
                    translationMatrix.TransformVector2D(lineSection.StartVector);
                    translationMatrix.TransformVector2D(lineSection.EndVector);
                }
                else if (section is IArcSection)
                {
                    IArcSection s = section as IArcSection;
                    translationMatrix.TransformVector2D(s.CenterVector);
                    translationMatrix.TransformVector2D(s.StartVector);
                    translationMatrix.TransformVector2D(s.EndVector);

                    double tempX = s.StartVector.X;
                    double tempY = s.StartVector.Y;
                    s.StartVector.X = s.EndVector.X;
                    s.StartVector.Y = s.EndVector.Y;
                    s.EndVector.X = tempX;
                    s.EndVector.Y = tempY;
                }
            }
            return result;
        }

        private IPerimeter CreatePerimeter_CornerBottomRight(CircleModel model, double ls)
        {
            // Scaling both axes by -1 is a half turn, not a reflection, so neither the edge angles
            // nor the arc direction need adjusting.
            IPerimeter result = this.CreatePerimeter_CornerTopLeft(model, ls);

            Matrix translationMatrix = new Matrix(-1d, 0d, 0d, -1d, 0d, 0d);
            foreach (ISection section in result.Sections)
            {
                if (section is ILineSection)
                {
                    ILineSection lineSection = section as ILineSection;
                    translationMatrix.TransformVector2D(lineSection.DirectionVector);
                    translationMatrix.TransformVector2D(lineSection.StartVector);
                    translationMatrix.TransformVector2D(lineSection.EndVector);
                }
                else if (section is IArcSection)
                {
                    IArcSection s = section as IArcSection;
                    translationMatrix.TransformVector2D(s.CenterVector);
                    translationMatrix.TransformVector2D(s.StartVector);
                    translationMatrix.TransformVector2D(s.EndVector);
                }
            }
            return result;
        }
    }
}
