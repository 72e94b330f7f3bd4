/*
 * A calculation made of others: a list of calculations plus a base one and a current one.
 */
using System.Collections.Generic;

namespace HdbZ.Calculation.Contracts
{
    public interface IDesignCodeMultipleCalculation: IDesignCodeCalculation
    {
        IDesignCodeCalculation CurrentCalculation { get; }

        IDesignCodeCalculation BaseCalculation { get; }

        IList<IDesignCodeCalculation> SetOfCalculations { get;}
    }
}
