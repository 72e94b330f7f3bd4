/*
 * Exposes the kernel's services as an IServiceProvider, with every lookup going to a private
 * ServiceContainer. The generic overloads cast whatever that lookup returns to the requested type.
 */
using ASFrame;
using SOLRITO.Contracts;
using System;
using System.ComponentModel.Design;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class CalculationKernelServices : IServiceProvider
    {
        private ServiceContainer _ServiceContainer;
        private ServiceFactory _ServiceFactory;
        public object GetService(Type serviceType)
        {
            return _ServiceContainer.GetService(serviceType);
        }
        public T GetService<T>()
        {
            return (T)GetService<T>(typeof(T));
        }
        public T GetService<T>(Type serviceType)
        {
            return (T)_ServiceContainer.GetService(serviceType);
        }

        public CalculationKernelServices(IApplicationService serviceContainer)
        {
            _ServiceContainer = new ServiceContainer();
            // _ServiceContainer must be created before this line, because the factory's container
            // asks this provider for an IServiceContainer to promote its registrations into.
            _ServiceFactory = new ServiceFactory(this, serviceContainer);
        }
    }
}
