namespace ASFrame.Formula
{
    /// <summary>
    /// A part of a printed or displayed formula: a variable name or an operation of two parts.
    /// </summary>
    public interface IOperand
    {
    }
}
