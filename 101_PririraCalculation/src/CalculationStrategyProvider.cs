using System.ComponentModel;
using SOLRITO.Contracts;

namespace Pririra.Calculation
{
    /// <summary>
    /// The provider of the lattice-girder calculations per design code. Those calculations are not
    /// part of this repository, so it offers none: there is no strategy to run, and the status is
    /// not OK.
    /// </summary>
    public class CalculationStrategyProvider : ICalculationStrategyProvider
    {
        public event IRequesting.RequestingEventHandler Requesting;

        public event PropertyChangedEventHandler PropertyChanged;

        public ICalculationStrategy CalculationStrategy => null;

        public IStatus Status { get; } = new NotCalculated();

        public bool IsDataWritingBack { get; set; }

        public void Clear()
        {
        }

        public void StartCalculation()
        {
        }

        public void Attach()
        {
        }

        public void Detach()
        {
        }

        private class NotCalculated : IStatus
        {
            public bool OK => false;
        }
    }
}
