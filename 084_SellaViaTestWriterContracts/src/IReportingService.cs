namespace SellaVia.TestWriter.Contracts
{
    /// <summary>
    /// Receives the intermediate values a calculation kernel writes down while it runs.
    /// </summary>
    public interface IReportingService
    {
        void Clear();

        void WriteLine();

        void WriteLine(string text);

        void Refresh();
    }
}
