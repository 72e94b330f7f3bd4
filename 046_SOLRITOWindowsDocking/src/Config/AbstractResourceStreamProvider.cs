/*
 * Reads a layout from a resource embedded in the assembly of the concrete subclass. Each read of
 * LayoutStream returns a new stream, or null when no resource has that name, and the caller
 * disposes the stream.
 */
using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    internal abstract class AbstractResourceStreamProvider : ILayoutStreamProvider
    {
        private readonly string m_manifestResourceStreamName;

        protected AbstractResourceStreamProvider(string manifestResourceStreamName)
        {
            m_manifestResourceStreamName = manifestResourceStreamName;
        }

        public Stream LayoutStream => GetType().Assembly.GetManifestResourceStream(m_manifestResourceStreamName);
    }
}
