using SellaVia.Common;

namespace SOLRITO.Windows
{
    public class ControlServiceFactory : IServiceFactory
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="T:SOLRITO.Windows.ControlServiceFactory"/> class.
        /// </summary>
        public ControlServiceFactory()
        { }

        /// <summary>
        /// Creates the service.
        /// </summary>
        public IService CreateService()
        {
            // Each call builds a new ControlService, so no instance is shared between callers.
            return new ControlService();
        }
    }
}
