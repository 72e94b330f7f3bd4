namespace SOLRITO.ViewModel
{
    /// <summary>The property paths of HDB-S values whose variable names the var name service gives.</summary>
    internal static class HDBSVarName
    {
        public const string Da = "HDBS.AnchorConfig.Da";
        public const string Sa = "HDBS.AnchorConfig.Sa";
        public const string Sb = "HDBS.AnchorConfig.Sb";
    }
}
