using System;
using SellaVia.Data;

namespace SellaVia.Services
{
    /// <summary>The outcome of a calculation run.</summary>
    public class CalculationEventArgs : EventArgs
    {
        public bool IsSuccessful { get; set; }
    }

    /// <summary>Runs and clears the calculation of the current model.</summary>
    public interface ICalculationService
    {
        event EventHandler Started;

        event EventHandler<CalculationEventArgs> Calculated;

        event EventHandler Cleared;

        bool IsBusy { get; }

        void Start();

        void Clear();
    }

    /// <summary>Gives access to the loaded structure data.</summary>
    public interface IDataElementService
    {
        StructureData Root { get; }
    }
}
