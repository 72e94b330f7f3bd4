namespace SOLRITO.ReinforcementGrid
{
    using System;
    using System.Windows.Threading;

    /// <summary>
    /// The application's message pump, for code on the UI thread that waits on work done elsewhere.
    /// </summary>
    internal static class SolritoApplication
    {
        /// <summary>
        /// Lets the dispatcher of the calling thread process what waits at a higher priority than
        /// background.
        /// </summary>
        public static void DoEvents()
        {
            Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.Background, new Action(() => { }));
        }
    }
}
