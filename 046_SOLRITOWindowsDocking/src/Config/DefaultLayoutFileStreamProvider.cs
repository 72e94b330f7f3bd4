/*
 * Opens the layout file at the path that LocalAppDataConfigFileProvider gives, fixed when this
 * provider is created.
 */
namespace SOLRITO.Windows.Docking.Config
{
    internal class DefaultLayoutFileStreamProvider : AbstractFileStreamProvider
    {
        public DefaultLayoutFileStreamProvider() : base(new LocalAppDataConfigFileProvider().ConfigFilePath)
        { }
    }
}
