/*
 * Describes a straight corridor from StartVec to EndVec. A point is projected onto the segment and
 * comes back with one fixed direction taken from the segment's Normal.
 */
using SOLRITO.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class TranslateCorridor : ITranslateCorridor, ICorridor
    {
        private Vector2D _studRailDirection;

        public TranslateCorridor(Vector2D startVec, Vector2D endVec)
        {
            StartVec = startVec;
            EndVec = endVec;
            // The direction is computed only here and in Refresh, and the end point setters do not
            // update it, so call Refresh after moving either end.
            if(StartVec != null && EndVec != null) _studRailDirection = (EndVec - StartVec).Normal;
        }

        public Vector2D StartVec { get; set; }
        public Vector2D EndVec { get; set; }
        public Vector2D GetPlumbPointOnSection(Vector2D p, ref Vector2D studRailDirectionPlumbPointToP)
        {
            // When VectorGeo finds no point on the segment, both the result and the direction come
            // back null.
            Vector2D result = VectorGeo.GetPlumbPointOnSection(StartVec, EndVec, p);
            if (result != null)
            {
                studRailDirectionPlumbPointToP = _studRailDirection;
                return result;
            }
            else
            {
                studRailDirectionPlumbPointToP = null;
                return result;
            }
        }

        public void Refresh()
        {
            if (StartVec != null && EndVec != null) _studRailDirection = (EndVec - StartVec).Normal;
        }
    }
}
