namespace SOLRITO.AllPlan.Appendix
{
    /// <summary>
    /// Calculation cases, numbered in this order from 0 and compared by number with a position's
    /// unit case.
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
