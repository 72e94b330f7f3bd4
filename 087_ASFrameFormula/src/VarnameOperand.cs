namespace ASFrame.Formula
{
    /// <summary>
    /// A variable written as a name with an index, e.g. Name "u", Index "0" for u0.
    /// </summary>
    public class VarnameOperand : IOperand
    {
        public string Name { get; set; }

        public string Index { get; set; }
    }
}
