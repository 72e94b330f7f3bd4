/*
 * Combines the strategy, results, stud-availability, refresh, request and property-change
 * contracts into one calculation contract that can be started and refreshed and that reports its
 * status and whether it is repeated.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using System.ComponentModel;
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    public interface IDesignCodeCalculation : ICalculationStrategy, ICalculationResultsHDBS, ISetStudAvailable, IRefresh, IRequesting, INotifyPropertyChanged
    {
        /// <summary>
        /// One Refresh for ICalculationStrategy and IRefresh.
        /// </summary>
        new void Refresh();
        void Start();
        IStatus Status { get; }
        bool IsRepeated { get; }
        bool IsDataWritingBack { get; set; }
    }
}
