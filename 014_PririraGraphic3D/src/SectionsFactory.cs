/*
 * Builds a 2D path as a list of line and arc sections for a given height and length, each section
 * starting where the previous one ends. It opens with a short horizontal lead-in and a bottom arc,
 * then repeats per apex a rising line, a top arc, a falling line and a bottom arc. Line lengths
 * are solved so each leg rises the height less uflo.
 */
using System;
using System.Collections.Generic;
using Pririra.Graphic.Sections;
using Pririra.Contracts.Factories;
using SellaVia.Math;
using static System.Math;

namespace Pririra.Graphic3D
{
    internal class SectionsFactory
    {
        public SectionsFactory()
        {
        }

        public List<ISection> GetLatticeGirderBendingSections(double startX, double startY, double height, double length)
        {
            // One apex per 200 of length, with halves rounded to even: 1000 gives 5, 900 gives 4,
            // 1100 gives 6. It must be computed before the loop reuses length; the list ends with
            // 2 + 4 × apexCount sections.
            int apexCount = (int)Math.Round(length / 200);
            double h1 = height;
            double uflo = 9;
            // r1 = 22.5 and r2 = 14.5; α1 and α2 are in radians, turned to degrees for the
            // rotation calls.
            double r1 = (36 + uflo) / 2;
            double r2 = (20 + uflo) / 2;
            double α1 = ValueFactoty.Alpha1(h1);
            double α2 = ValueFactoty.Alpha2(h1);
            double rotateCount = α1 * 180 / PI;
            double rotateCount2 = α2 * 180 / PI;

            List<ISection> list = new List<ISection>();

            LineSection ls = new LineSection();
            list.Add(ls);
            ls.StartVector = new Vector2D(startX, startY + uflo / 2);
            ls.EndVector = new Vector2D(startX + 0.1, startY + uflo / 2);
            ArcSection arg = new ArcSection();
            list.Add(arg);
            // Centre is 27 above startY and the arc starts 4.5 above it, a gap of r1, so the arc
            // starts tangent to the lead-in.
            arg.CenterVector = new Vector2D(ls.EndVector.X, startY + 18 + uflo);
            arg.StartVector = new Vector2D(ls.EndVector.X, startY + uflo / 2);
            arg.EndVector = new Vector2D(arg.StartVector);
            arg.EndVector.RotateAt(rotateCount, arg.CenterVector);
            arg.Radius = r1;
            arg.Rotation = EMathRotation.CCW;

            for (int i = 0; i < apexCount; i++)
            {
                ls = new LineSection();
                list.Add(ls);
                ls.StartVector = new Vector2D(arg.EndVector);
                Vector2D v = new Vector2D(1, 0);
                v.Rotate(rotateCount);
                // Chosen so the bottom arc, this line and the top arc rise h1 - uflo in all:
                // length·sin α1 + (r1 + r2)(1 - cos α1).
                length = (h1 - uflo - (r1 + r2) * (1 - Cos(α1))) / Sin(α1);
                ls.EndVector = ls.StartVector + v * length;
                arg = new ArcSection();
                list.Add(arg);
                arg.StartVector = new Vector2D(ls.EndVector);
                Vector2D n = (ls.EndVector - ls.StartVector).Normal;
                arg.CenterVector = arg.StartVector + n * r2;
                arg.EndVector = new Vector2D(arg.StartVector);
                // Clockwise from direction α1 to α2 + 180°, the direction of the falling line.
                arg.EndVector.RotateAt(-(rotateCount + 180 - rotateCount2), arg.CenterVector);
                arg.Radius = r2;
                arg.Rotation = EMathRotation.CW;
                ls = new LineSection();
                list.Add(ls);
                ls.StartVector = new Vector2D(arg.EndVector);
                v = new Vector2D(1, 0);
                v.Rotate(rotateCount2);
                v.Negate();
                // Same rise rule for the falling leg, with π - α2 in place of α1.
                length = (h1 - uflo - (r1 + r2) * (1 - Cos(PI - α2))) / Sin(α2);
                ls.EndVector = ls.StartVector + v * length;
                arg = new ArcSection();
                list.Add(arg);
                arg.StartVector = new Vector2D(ls.EndVector);
                n = (ls.EndVector - ls.StartVector).Normal;
                n.Negate();
                arg.CenterVector = arg.StartVector + n * r1;
                arg.EndVector = new Vector2D(arg.StartVector);
                arg.Radius = r1;
                arg.Rotation = EMathRotation.CCW;
                // The last bottom arc turns only back to horizontal; earlier ones continue to
                // angle α1 to start the next rising line.
                if (i == (apexCount - 1))
                {
                    arg.EndVector.RotateAt(180 - rotateCount2, arg.CenterVector);
                }
                else
                {
                    arg.EndVector.RotateAt(180 - rotateCount2 + rotateCount, arg.CenterVector);
                }
            }

            return list;
        }
    }
}
