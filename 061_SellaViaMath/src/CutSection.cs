namespace SellaVia.Math.Mathe
{
    public static class CutSection
    {
        /// <summary>
        /// Length of the segment pa1-pe1 that lies inside the wedge with apex pa2 whose edges run
        /// through pe2 and pe3 (pa3 is the apex of the second edge, the same point as pa2);
        /// 0 when none of it does or the edges are parallel.
        /// </summary>
        public static double getCutSectionLength(PointD pa1, PointD pe1, PointD pa2, PointD pe2, PointD pa3, PointD pe3)
        {
            var start = new EquationSolver2D(pe2.X - pa2.X, pe3.X - pa2.X, pa1.X - pa2.X, pe2.Y - pa2.Y, pe3.Y - pa2.Y, pa1.Y - pa2.Y);
            var end = new EquationSolver2D(pe2.X - pa2.X, pe3.X - pa2.X, pe1.X - pa2.X, pe2.Y - pa2.Y, pe3.Y - pa2.Y, pe1.Y - pa2.Y);
            if (start.SolutionStatus != EquationSolver2D.Status.OneSolution)
                return 0;
            // Both wedge coordinates run linearly along the segment; inside means both >= 0.
            double t0 = 0, t1 = 1;
            foreach (var (a, b) in new[] { (start.X, end.X), (start.Y, end.Y) })
            {
                if (System.Math.Abs(b - a) < 1e-15)
                {
                    if (a < 0) return 0;
                    continue;
                }
                double t = -a / (b - a);
                if (b > a) t0 = System.Math.Max(t0, t);
                else t1 = System.Math.Min(t1, t);
            }
            return t1 > t0 ? (t1 - t0) * Geo.Distance(pa1, pe1) : 0;
        }
    }
}
