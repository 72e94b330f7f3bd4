using System;
using System.Windows.Threading;

namespace ASFrame.Extensions.Windows
{
    public static class DispatcherExtensions
    {
        /// <summary>
        /// Keeps the dispatcher processing its queue until the condition turns false, so work
        /// queued on the same thread (rendering, for one) can finish before the caller goes on.
        /// </summary>
        public static void BlockWhile(this Dispatcher dispatcher, Func<bool> condition)
        {
            dispatcher.ThrowIfNull("dispatcher");
            condition.ThrowIfNull("condition");
            while (condition())
            {
                dispatcher.Invoke(DispatcherPriority.Background, new Action(() => { }));
            }
        }
    }
}
