using SellaVia.Common;

namespace SOLRITO.TestWriter.Factories
{
    /// <summary>
    /// Test writer service factory
    /// </summary>
    public class TestWriterFactory : IServiceFactory
    {
        public IService CreateService()
        {
            return new TestWriterService();
        }
    }
}
