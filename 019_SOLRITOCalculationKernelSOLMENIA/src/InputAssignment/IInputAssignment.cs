namespace SOLRITO.Calculation.Kernel.SOLMENIA.InputAssignment
{
    /// <summary>
    /// 输入赋值接口
    /// </summary>
    internal interface IInputAssignment
    {
        /// <summary>
        /// The calculation that Assignment fills with input values; must be set before Assignment
        /// is called.
        /// </summary>
        IDesignCodeCalculation DesignCodeCalculation { get; set; }

        /// <summary>
        /// 给类的实例赋值。
        /// </summary>
        void Assignment();
    }
}
