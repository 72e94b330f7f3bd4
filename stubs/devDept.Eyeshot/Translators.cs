// Stand-in for devDept Eyeshot: the namespace devDept.Eyeshot.Translators, which 044 imports but uses nothing of.
namespace devDept.Eyeshot.Translators
{
    internal static class NamespaceMarker
    {
    }
}
