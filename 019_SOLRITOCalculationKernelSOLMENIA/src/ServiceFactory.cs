/*
 * Creates a child ServiceContainer whose parent is the given provider, and registers one
 * clsHDB_Availability instance in it during construction.
 */
using ASFrame;
using SOLRITO;
using SOLRITO.Calculation.Kernel;
using System;
using System.ComponentModel.Design;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class ServiceFactory : IServiceProvider
    {
        private ServiceContainer _ServiceContainer;
        public object GetService(Type serviceType)
        {
            return _ServiceContainer.GetService(serviceType);
        }
        public ServiceFactory(IServiceProvider parentProvider, SOLRITO.Contracts.IApplicationService serviceContainer)
        {
            _ServiceContainer = new ServiceContainer(parentProvider);

            // With promote set to true, the instance is added to the parent's container, which the
            // parent returns when asked for IServiceContainer. The cast decides which constructor
            // overload receives the null.
            _ServiceContainer.AddService(typeof(clsHDB_Availability), new clsHDB_Availability(serviceContainer, (SOLRITO.Calculation.Kernel.CalculationKernelServices)null), true);

        }
    }
}
