/*
 * Assigns ring corridors to a given arrangement at a column corner, running the corridor strategy
 * in only one reference orientation: EdgeX positive and EdgeY negative. The other three corners
 * are built in that frame, with both edge angles negated when the edges point the same way. The
 * finished corridors are then mapped back by a mirror or a half turn. Only corridors are
 * transformed; element positions stay as given.
 */
using HdbZ.Contracts;
using System.Linq;
using System.Windows.Media;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_WithGivenArrangement_Corner : ArrangementStrategy_WithGivenArrangement
    {
        public ArrangementStrategy_WithGivenArrangement_Corner(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            var arrangement = arrangementModel.Arrangement as Arrangement;
            Arrangements.Add(arrangement);
            var geoModel = arrangementModel.GeometryModel;
            // Stays the identity for a corner matching no case below, so the final transform then
            // changes nothing.
            var matrix = Matrix.Identity;

            //以一推三
            if (geoModel.EdgeX != null && geoModel.EdgeY != null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative)
            {
                // Reference corner: the corridors are already in the right frame, so no transform
                // is applied.
                CreateRings(arrangementModel, arrangement);
                return;
            }

            if (geoModel.EdgeX != null && geoModel.EdgeY != null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive)
            {
                // The geometry model is shared, so the angles are negated only for the build and
                // put back right after it.
                geoModel.EdgeX.Angle *= -1;
                geoModel.EdgeY.Angle *= -1;

                CreateRings(arrangementModel, arrangement);

                // The matrix set next, (-1,0,0,1), negates x and mirrors the built corridors onto
                // this corner.
                geoModel.EdgeX.Angle *= -1;
                geoModel.EdgeY.Angle *= -1;

                //Y方向镜像
                matrix = new Matrix(-1, 0, 0, 1, 0, 0);
            }
            if (geoModel.EdgeY != null && geoModel.EdgeX != null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative)
            {
                geoModel.EdgeX.Angle *= -1;
                geoModel.EdgeY.Angle *= -1;

                CreateRings(arrangementModel, arrangement);

                // The matrix set next, (1,0,0,-1), negates y and mirrors the built corridors onto
                // this corner.
                geoModel.EdgeX.Angle *= -1;
                geoModel.EdgeY.Angle *= -1;

                //X方向镜像
                matrix = new Matrix(1, 0, 0, -1, 0, 0);
            }

            //中心镜像
            if (geoModel.EdgeY != null && geoModel.EdgeX != null
                && geoModel.EdgeX.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Negative
                && geoModel.EdgeY.Direction == SOLRITO.Perimeter.Contracs.EMathDirection.Positive)
            {
                // Angles stay as they are; (-1,0,0,-1) turns the corridors half a turn about the
                // origin.
                CreateRings(arrangementModel, arrangement);

                matrix = new Matrix(-1, 0, 0, -1, 0, 0);
            }

            // Arrangements.Last() is the arrangement added at the top of this call.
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
