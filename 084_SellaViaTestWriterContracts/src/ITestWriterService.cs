using System;

namespace SellaVia.TestWriter.Contracts
{
    /// <summary>
    /// Writes a test method for the calculated position; WriteTest tells that a new one can be read.
    /// </summary>
    public interface ITestWriterService
    {
        event EventHandler WriteTest;

        string GetTest();
    }

    /// <summary>
    /// Writes the test method for one design code.
    /// </summary>
    public interface ITestWriterStrategy
    {
        string GetTest();
    }
}
