/*
 * Opens a layout file for reading. Each read of LayoutStream opens a new FileStream that the
 * caller must dispose, and a missing file makes the read throw.
 */
using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    internal abstract class AbstractFileStreamProvider : ILayoutStreamProvider
    {
        private readonly string m_fileName;

        protected AbstractFileStreamProvider(string fileName)
        {
            m_fileName = fileName;
        }

        public Stream LayoutStream => File.OpenRead(m_fileName);
    }
}
