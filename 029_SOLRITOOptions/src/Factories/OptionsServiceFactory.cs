using SOLRITO.Options.Services;
using SellaVia.Common;

namespace SOLRITO.Options.Factories
{
    /// <summary>
    /// The class defines the options service factory
    /// </summary>
    public class OptionsServiceFactory : IServiceFactory
    {
        /// <summary>
        /// The constructor
        /// </summary>
        public OptionsServiceFactory()
        {
        }

        /// <summary>
        /// The methods creates the options service
        /// </summary>
        public IService CreateService()
        {
            // Each call returns a fresh OptionsService; this factory keeps no instance, so any
            // sharing of one service is up to the caller.
            return new OptionsService();
        }
    }
}
