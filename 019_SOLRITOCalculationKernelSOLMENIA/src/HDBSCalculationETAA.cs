/*
 * Wrapper variant whose constructor, after the inherited constructors have run, replaces both side
 * cores with HDBSCalculationETAACore instances and forwards their Requesting events. All other
 * wrapper behaviour, including the left/right merge in Calculation, is inherited.
 */
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    using System;

    using SOLRITO.Contracts;

    internal class HDBSCalculationETAA : HDBSCalculationETA
    {
        public HDBSCalculationETAA(IApplicationService serviceContainer, IServiceProvider serviceProvider)
            : base(serviceContainer, serviceProvider)
        {
            this.leftCalculation = new HDBSCalculationETAACore(serviceContainer, serviceProvider, true);
            this.rightCalculation = new HDBSCalculationETAACore(serviceContainer, serviceProvider, false);
            this.leftCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
            this.rightCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
        }
    }
}
