/*
 * Reads its layout from a second embedded resource, separate from the default layout's.
 */
namespace SOLRITO.Windows.Docking.Config
{
    internal class MbLayoutResourceStreamProvider : AbstractResourceStreamProvider
    {
        public MbLayoutResourceStreamProvider() : base("HDB.Windows.Docking.Config.Mb.Layout.xml")
        {
        }
    }
}
