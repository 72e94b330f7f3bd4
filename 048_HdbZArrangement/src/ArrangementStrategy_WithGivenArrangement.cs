/*
 * Takes the arrangement the model already holds and gives each element the motion corridors of its
 * ring, without moving or adding elements, then sorts the elements. Ring 1 gets column corridors.
 * Each of rings 2 to RingCount gets one corridors object from the corridor strategy, shared by
 * every element of that ring.
 */
using HdbZ.Contracts;
using System.Linq;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_WithGivenArrangement : ArrangementStrategy_Base
    {
        public ArrangementStrategy_WithGivenArrangement(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base()
        {
            // The base constructor takes no strategy, so the field is set here.
            this.motionCorridorStrategy = motionCorridorStrategy;
        }

        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            var arrangement = arrangementModel.Arrangement as Arrangement;
            Arrangements.Add(arrangement);
            CreateRingOnColumn(arrangementModel, arrangement);
            // Starts at 2 because ring 1 was handled above. With RingCount below 2 only ring 1 is
            // filled, and elements in rings above RingCount keep whatever corridors they already
            // had.
            for (int i = 2; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arrangement, i);
            }

            arrangement.Elements.Sort();
        }

        protected virtual void CreateRingOnColumn(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            var motionCorridors = motionCorridorStrategy.CreateMotionCorridorsOnColumn(arrangementModel.GeometryModel, 1);
            foreach (var element in arrangement.Elements.Where(n => n.RingNumber == 1))
            {
                element.MotionCorridors = motionCorridors;
            }
        }

        protected void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {           
            var motionCorridors = motionCorridorStrategy.CreateMotionCorridors(arrangementModel.GeometryModel, ringNumber);
            foreach (var element in arrangement.Elements.Where(n => n.RingNumber == ringNumber))
            {
                element.MotionCorridors = motionCorridors;
            }
        }
    }
}
