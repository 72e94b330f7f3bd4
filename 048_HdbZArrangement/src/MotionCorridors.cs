/*
 * Snaps a stud rail onto a set of motion corridors while it is dragged toward a target point.
 * MoveStudRail projects the target onto every corridor, moves the rail's insert point onto the
 * nearest projection and turns the rail to the direction that corridor reports. When no corridor
 * yields a projection, it falls back to the nearest corridor end point and aims the rail at the
 * target. RotateStudRail keeps the rail's position and only turns it toward the target. Both
 * methods change the rail in place and return true.
 */
using System;
using System.Collections.Generic;
using SOLRITO.Contracts;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class MotionCorridors : IMotionCorridors<IHDBZPosition>
    {
        /// <summary>
        /// The order of this list matters only for ties: the comparison is strict, so the earlier
        /// corridor wins.
        /// </summary>
        public List<ICorridor> CorridorList { get; } = new List<ICorridor>();

        public MotionCorridors()
        {
        }

        public bool MoveStudRail(IHDBZPosition studRail, double dx, double dy,Vector2D movePoint)
        {
            double distance = double.MaxValue;
            Vector2D plumbPointOfP = null;
            Vector2D studRailDirectionPlumbPointToP = null;
            bool isTranslatecorridor = false;

            for (int i = 0; i <= CorridorList.Count - 1; i++)
            {
                Vector2D studRailDirectionPlumbPointToPInLoop = null;
                // The corridor fills the direction output together with the point, and both are
                // kept as a pair for the closest hit.
                Vector2D plumbPointInLoop = CorridorList[i].GetPlumbPointOnSection(movePoint, ref studRailDirectionPlumbPointToPInLoop);
                if (plumbPointInLoop != null)
                {
                    double length = (plumbPointInLoop - movePoint).Length;
                    if (length < distance)
                    {
                        distance = length;
                        var crroidor = CorridorList[i];
                        plumbPointOfP = plumbPointInLoop;
                        studRailDirectionPlumbPointToP = studRailDirectionPlumbPointToPInLoop;
                        isTranslatecorridor = crroidor is ITranslateCorridor;
                    }
                }
            }

            if(plumbPointOfP != null)
            {
                // On a straight corridor with a step dx above 0.001, the move from the rail's
                // current point is cut to a whole number of steps. For example, a move of 23.7
                // with dx 5 becomes truncate(4.74) * 5 = 20.
                if(isTranslatecorridor && dx > 0.001)
                {
                    var scaleProcessedTheCentDisVector = (plumbPointOfP - studRail.InsertPoint).Length;
                    plumbPointOfP = VectorGeo.GetPointOnLineWithDistance(studRail.InsertPoint, plumbPointOfP, Math.Truncate(scaleProcessedTheCentDisVector / dx) * dx);
                }

                Vector2D calculateCenterVec = plumbPointOfP - studRail.InsertPoint;
                studRail.Translate(calculateCenterVec.X, calculateCenterVec.Y);
                // The difference of the two angles is passed, so the rail turns from its current
                // direction to the corridor's direction.
                double rotateAngle = studRailDirectionPlumbPointToP.Angle - studRail.Direction.Angle;
                studRail.Rotate(rotateAngle);
            }
            else
            {
                // Fallback: both end points of every corridor are compared, and an empty list
                // leaves the rail untouched.
                distance = double.MaxValue;
                Vector2D closestPonit = null;
                for (int i = 0; i <= CorridorList.Count - 1; i++)
                {
                    double length = (CorridorList[i].StartVec - movePoint).Length;
                    if(length < distance)
                    {
                        closestPonit = CorridorList[i].StartVec;
                        distance = length;
                    }

                    length = (CorridorList[i].EndVec - movePoint).Length;
                    if (length < distance)
                    {
                        closestPonit = CorridorList[i].EndVec;
                        distance = length;
                    }
                }

                if(closestPonit != null)
                {
                    Vector2D calculateCenterVec = closestPonit - studRail.InsertPoint;
                    studRail.Translate(calculateCenterVec.X, calculateCenterVec.Y);
                    // From the chosen end point the rail is aimed toward the target point.
                    Vector2D calculateDirection = movePoint - closestPonit;
                    calculateDirection.Normalize();
                    double rotateAngle = calculateDirection.Angle - studRail.Direction.Angle;
                    studRail.Rotate(rotateAngle);
                }
            }
            return true;
        }

        /// <summary>
        /// Keeps the rail at its insert point and turns it so its direction points from that point
        /// to movePoint.
        /// </summary>
        public bool RotateStudRail(IHDBZPosition studRail, double dx, double dy, Vector2D movePoint)
        {
            Vector2D plumbPointOfP = studRail.InsertPoint;

            if(plumbPointOfP != null)
            {
                Vector2D calculateCenterVec = plumbPointOfP - studRail.InsertPoint;
                studRail.Translate(calculateCenterVec.X, calculateCenterVec.Y);

                Vector2D calculateDirection = movePoint - plumbPointOfP;
                calculateDirection.Normalize();
                double rotateAngle = calculateDirection.Angle - studRail.Direction.Angle;
                studRail.Rotate(rotateAngle);
            }

            return true;
        }
    }
}
