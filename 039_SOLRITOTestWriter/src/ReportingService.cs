using System.Diagnostics;
using System.Text;
using SellaVia.TestWriter.Contracts;

namespace SOLRITO.TestWriter
{
    /// <summary>
    /// Collects the intermediate values that the calculation kernels write down during one run
    /// (Clear starts a run) and hands the collected report to the debug output on Refresh.
    /// </summary>
    public class ReportingService : IReportingService, SellaVia.Common.IService
    {
        private readonly StringBuilder report = new StringBuilder();

        public void Clear()
        {
            report.Clear();
        }

        public void WriteLine()
        {
            report.AppendLine();
        }

        public void WriteLine(string text)
        {
            report.AppendLine(text);
        }

        public void Refresh()
        {
            Debug.Write(report.ToString());
            Debug.Flush();
        }

        /// <summary>The report of the current run.</summary>
        public override string ToString()
        {
            return report.ToString();
        }
    }
}
