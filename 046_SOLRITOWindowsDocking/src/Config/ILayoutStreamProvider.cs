using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    /// <summary>
    /// A docking layout to load, given as a stream that the caller disposes.
    /// </summary>
    public interface ILayoutStreamProvider
    {
        Stream LayoutStream { get; }
    }
}
