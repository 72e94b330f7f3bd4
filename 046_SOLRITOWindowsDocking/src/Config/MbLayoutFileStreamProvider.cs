/*
 * Opens the file at the path MbLayoutFileProvider gives, fixed at construction.
 */
namespace SOLRITO.Windows.Docking.Config
{
    internal class MbLayoutFileStreamProvider : AbstractFileStreamProvider
    {
        public MbLayoutFileStreamProvider() : base(new MbLayoutFileProvider().ConfigFilePath)
        { }
    }
}
