/*
 * Wrapper variant whose constructor, after the inherited constructors have run, replaces both side
 * cores with HDBSCalculationETANORCore instances and forwards their Requesting events. The
 * left/right merge and all shared inputs are inherited unchanged.
 */
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    using System;

    using SOLRITO.Contracts;

    internal class HDBSCalculationETANOR : HDBSCalculationETA
    {
        public HDBSCalculationETANOR(IApplicationService serviceContainer, IServiceProvider serviceProvider)
            : base(serviceContainer, serviceProvider)
        {
            this.leftCalculation = new HDBSCalculationETANORCore(serviceContainer, serviceProvider, true);
            this.rightCalculation = new HDBSCalculationETANORCore(serviceContainer, serviceProvider, false);
            this.leftCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
            this.rightCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
        }
    }
}
