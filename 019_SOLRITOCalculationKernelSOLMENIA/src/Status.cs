/*
 * Carries a success flag that only code in this assembly can set.
 */
using SOLRITO.Contracts;
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    class Status:IStatus
    {
        bool oK;
        public Status()
        {

        }

        /// <summary>
        /// Reads false until set.
        /// </summary>
        public bool OK { get => oK; internal set => oK = value; }
    }
}
