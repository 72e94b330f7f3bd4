namespace ASFrame.Formula
{
    /// <summary>
    /// Two operands joined by an operator, e.g. "/"; HasEnclosingMarks asks for brackets around it.
    /// </summary>
    public class Operation : IOperand
    {
        public IOperand Operand1 { get; set; }

        public string Operator { get; set; }

        public IOperand Operand2 { get; set; }

        public bool HasEnclosingMarks { get; set; }
    }
}
