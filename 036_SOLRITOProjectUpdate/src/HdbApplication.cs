namespace SOLRITO.Project.Update
{
    using System;
    using System.Windows.Threading;

    /// <summary>
    /// The application's message pump, for loops that wait on work done elsewhere.
    /// </summary>
    internal static class HdbApplication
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
