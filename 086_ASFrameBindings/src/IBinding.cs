using System;

namespace ASFrame.Bindings
{
    /// <summary>
    /// A binding that copies a source member to a target member; disposing it stops the updates.
    /// </summary>
    public interface IBinding : IDisposable
    {
        /// <summary>
        /// Copies the current source value to the target now.
        /// </summary>
        void ForceTargetUpdate();
    }
}
