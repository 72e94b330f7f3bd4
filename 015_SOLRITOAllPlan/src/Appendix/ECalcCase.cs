namespace SOLRITO.AllPlan.Appendix
{
    /// <summary>
    /// Calculation cases, compared with a position's unit case by number: the side cases 1 to 7
    /// and the column ends 8 to 10.
    /// </summary>
    public enum ECalcCase
    {
        I_side_via,
        I_side_I_shape,
        I_side_I_open,
        I_side_not_KO,
        L_side_via,
        L_side_I_shape,
        L_side_I_open,
        L_side_not_KO,
        End_column,
        End_column_I_shape,
        End_column_I_open,
    }
}
