using System;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Entry point of HDB.Windows: runs the instance Main of Program on this STA thread.
    /// </summary>
    static class Startup
    {
        [STAThread]
        static void Main(string[] args)
        {
            new Program().Main(args);
        }
    }
}
