/*
 * Combines the calculation, request, service-provider, refresh and change-notification contracts,
 * and adds start, status, repeat and write-back members.
 */
using SOLRITO.Contracts;
using System.ComponentModel;

namespace HdbZ.Calculation.Contracts
{
    public interface IDesignCodeCalculation: ICalculationStrategy, IRequesting, System.IServiceProvider, IRefresh, INotifyPropertyChanged
    {

        void Start();

        /// <summary>One Refresh for both ICalculationStrategy and IRefresh.</summary>
        new void Refresh();
        
        IStatus Status { get;}

        bool IsRepeated { get; }

        /// <summary>
        /// This is the only member with a setter, so callers can switch write-back on or off.
        /// </summary>
        bool IsDataWritingBack { get; set; }

    }
}
