// Stand-in for Telerik UI for WPF: the namespace Telerik.Windows.Controls.ChromeTabs, which 047 imports but uses nothing of.
namespace Telerik.Windows.Controls.ChromeTabs
{
    internal static class NamespaceMarker
    {
    }
}
