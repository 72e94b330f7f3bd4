using System.Diagnostics;

namespace SellaVia.TestWriter.Contracts
{
    /// <summary>
    /// The reporting service used when none is registered: lines go to the debug output.
    /// </summary>
    public class DebugReportingService : IReportingService
    {
        public void Clear()
        {
        }

        public void WriteLine()
        {
            Debug.WriteLine(string.Empty);
        }

        public void WriteLine(string text)
        {
            Debug.WriteLine(text);
        }

        public void Refresh()
        {
            Debug.Flush();
        }
    }
}
