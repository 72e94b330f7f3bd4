/*
 * Reads the default layout from the same embedded resource that the fallback layout command loads.
 */
namespace SOLRITO.Windows.Docking.Config
{
    internal class DefaultLayoutResourceStreamProvider : AbstractResourceStreamProvider
    {
        public DefaultLayoutResourceStreamProvider() : base("HDB.Windows.Docking.Config.Docking.xml")
        {
        }
    }
}
