namespace SellaVia.Math
{
    /// <summary>Solves a11*X + a12*Y = b1, a21*X + a22*Y = b2 (Cramer's rule).</summary>
    public class EquationSolver2D
    {
        public enum Status
        {
            NoSolution,
            OneSolution,
            InfiniteSolutions
        }

        public EquationSolver2D(double a11, double a12, double b1, double a21, double a22, double b2)
        {
            double det = a11 * a22 - a12 * a21;
            if (System.Math.Abs(det) > 1e-12)
            {
                X = (b1 * a22 - a12 * b2) / det;
                Y = (a11 * b2 - b1 * a21) / det;
                SolutionStatus = Status.OneSolution;
            }
            else
            {
                // Parallel rows: consistent only when the right sides are in the same ratio.
                bool consistent = System.Math.Abs(a11 * b2 - b1 * a21) < 1e-12 && System.Math.Abs(a12 * b2 - b1 * a22) < 1e-12;
                SolutionStatus = consistent ? Status.InfiniteSolutions : Status.NoSolution;
            }
        }

        public Status SolutionStatus { get; }

        public double X { get; }

        public double Y { get; }
    }
}
