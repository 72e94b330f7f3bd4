/*
 * Maps the reporting service factory onto creating a new ReportingService instance on each call.
 */
namespace SOLRITO.TestWriter.Factories
{
    /// <summary>
    /// Reporting Factory
    /// </summary>
    public class ReportingFactory : SellaVia.Common.IServiceFactory
    {
        public SellaVia.Common.IService CreateService()
        {
           return new ReportingService();
        }
    }
}
