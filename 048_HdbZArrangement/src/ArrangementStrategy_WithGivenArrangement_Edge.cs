/*
 * Assigns ring corridors to a given arrangement beside a single column edge, running the corridor
 * strategy only for the reference case: a positive EdgeX with no EdgeY. A negative EdgeX is built
 * as it stands and given a half turn afterwards. A lone EdgeY is moved into the EdgeX slot, with
 * the column bounds swapped to match. After the build the geometry is restored and the corridors
 * are turned 90 degrees, plus a half turn when EdgeY is positive.
 */
using HdbZ.Contracts;
using System.Drawing;
using System.Linq;
using System.Windows.Media;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_WithGivenArrangement_Edge : ArrangementStrategy_WithGivenArrangement
    {
        public ArrangementStrategy_WithGivenArrangement_Edge(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            var arrangement = arrangementModel.Arrangement as Arrangement;
            Arrangements.Add(arrangement);
            var geoModel = arrangementModel.GeometryModel;
            var matrix = Matrix.Identity;

            if (geoModel.EdgeX != null && geoModel.EdgeY == null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive)
            {
                CreateRings(arrangementModel, arrangement);
                return;
            }
            if (geoModel.EdgeX != null && geoModel.EdgeY == null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative)
            {
                CreateRings(arrangementModel, arrangement);

                // (-1,0,0,-1) negates both coordinates, which is a half turn about the origin.
                matrix = new Matrix(-1, 0, 0, -1, 0, 0);
            }
            if (geoModel.EdgeY != null && geoModel.EdgeX == null
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative)
            {
                var edgeY = geoModel.EdgeY;
                geoModel.EdgeX = edgeY;
                geoModel.EdgeY = null;
                // The column rectangle as seen after a quarter turn: width and height swapped and
                // centred on the origin. For example, a column 400 wide and 200 high becomes x
                // -100, y -200, 200 wide, 400 high.
                var boundBak1 = new RectangleF(-geoModel.ColumnBounds.Height / 2, -geoModel.ColumnBounds.Width / 2,
                    geoModel.ColumnBounds.Height, geoModel.ColumnBounds.Width);
                var boundBak = geoModel.ColumnBounds;
                geoModel.ColumnBounds = boundBak1;

                CreateRings(arrangementModel, arrangement);

                //复原情况
                geoModel.EdgeX = null;
                // The geometry model is shared, so both edges and the bounds are put back before
                // the corridors are transformed.
                geoModel.EdgeY = edgeY;
                geoModel.ColumnBounds = boundBak;

                // new Matrix() is the identity for the WPF struct, so after Rotate(90) the result
                // is a pure quarter turn taking (1,0) to (0,1).
                matrix = new Matrix();

                //先逆时针旋转90度
                matrix.Rotate(90);
            }
            if (geoModel.EdgeY != null && geoModel.EdgeX == null
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive)
            {
                var edgeY = geoModel.EdgeY;
                geoModel.EdgeX = edgeY;
                geoModel.EdgeY = null;
                var boundBak1 = new RectangleF(-geoModel.ColumnBounds.Height / 2, -geoModel.ColumnBounds.Width / 2, geoModel.ColumnBounds.Height, geoModel.ColumnBounds.Width);
                var boundBak = geoModel.ColumnBounds;
                geoModel.ColumnBounds = boundBak1;

                CreateRings(arrangementModel, arrangement);

                //复原情况
                geoModel.EdgeX = null;
                geoModel.EdgeY = edgeY;
                geoModel.ColumnBounds = boundBak;

                // The half turn is multiplied on the left, so WPF applies it before the quarter
                // turn. The two commute and together make a 270 degree turn, which takes (1,0) to
                // (0,-1).
                matrix = new Matrix();
                //先逆时针旋转90度
                matrix.Rotate(90);
                //再中心镜像
                matrix = new Matrix(-1, 0, 0, -1, 0, 0) * matrix;
            }

            motionCorridorStrategy.TransformMotionCorridors(matrix, Arrangements.Last() as Arrangement);
        }

        private void CreateRings(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            CreateRingOnColumn(arrangementModel, arrangement);
            for (int i = 2; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arrangement, i);
            }

            arrangement.Elements.Sort();
        }
    }
}
