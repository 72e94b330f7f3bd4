/*
 * Exposes the result update as an application service. Once the application has loaded, it keeps
 * the data root and a process factory. Each StartUpdate or Refresh call then builds a new process
 * and runs it on that data: StartUpdate covers only outdated positions, and Refresh recalculates
 * all of them.
 */
namespace SOLRITO.Project.Update.Services
{
    using SOLRITO.Contracts;
    using SellaVia.Common;
    using IService = SellaVia.Common.IService;
    using SellaVia.Data;
    using SOLRITO.Project.Update;
    using SellaVia.Data.Update;
    using ASFrame.Extensions;

    internal sealed class ResultUpdateProcessService : IResultUpdateProcessService
    {
        private bool m_isDisposed;
        private StructureData m_data;
        private ResultUpdateProcessFactory m_processFactory;

        public ResultUpdateProcessService()
        {
        }

        public string Name { 
            get {
                return this.GetType().Name;
            } 
        }

        public void Dispose()
        {
            this.Dispose(true);
        }

        /// <summary>
        /// Must run before StartUpdate or Refresh, since both use the two fields set here.
        /// </summary>
        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            m_data = sender.GetService<IDataElementService>().Root;
            m_processFactory = new ResultUpdateProcessFactory(sender);
        }

        public void StartUpdate()
        {
            var process = m_processFactory.Create();
            process.Start(m_data);
        }

        public void Refresh()
        {
            var process = m_processFactory.Create(true);
            process.Start(m_data);
        }

        /// <summary>
        /// Only flags the instance as disposed; repeated calls return early.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (m_isDisposed)
            {
                return;
            }

            m_isDisposed = true;
        }
    }

    /// <summary>
    /// Each call creates a new, independent service instance.
    /// </summary>
    public class ResultUpdateProcessServiceFactory : IServiceFactory
    {
        public IService CreateService()
        {
            return new ResultUpdateProcessService();
        }
    }
}
