using System;
using System.ComponentModel.Design;

namespace ASFrame.Extensions
{
    /// <summary>
    /// Typed access to service providers and containers; the service type is the type argument.
    /// </summary>
    public static class ServiceContainerExtensions
    {
        /// <summary>
        /// Returns the default of T when the provider has no such service; throws when the
        /// registered object is not a T.
        /// </summary>
        public static T GetService<T>(this IServiceProvider provider)
        {
            object service = provider.ThrowIfNull("provider").GetService(typeof(T));
            return service == null ? default(T) : (T)service;
        }

        /// <summary>
        /// As GetService&lt;T&gt;; with required true a missing service throws instead.
        /// </summary>
        public static T GetService<T>(this IServiceProvider provider, bool required)
        {
            T service = provider.GetService<T>();
            if (required && service == null)
                throw new InvalidOperationException(typeof(T).FullName + " is not registered.");
            return service;
        }

        /// <summary>
        /// Registers the service under T, not under its runtime type. The container throws if T
        /// is already registered.
        /// </summary>
        public static void AddService<T>(this IServiceContainer container, T service)
        {
            container.ThrowIfNull("container").AddService(typeof(T), service);
        }

        /// <summary>
        /// Registers under T a callback that makes the service on its first lookup.
        /// </summary>
        public static void AddService<T>(this IServiceContainer container, ServiceCreatorCallback callback)
        {
            container.ThrowIfNull("container").AddService(typeof(T), callback);
        }
    }
}
