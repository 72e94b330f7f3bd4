namespace SellaVia.Design.Images.Media
{
    /// <summary>
    /// The 16 x 16 icons of the menus and tool bars, as URIs relative to the application (they lie
    /// in this assembly under Images/16x16; blank placeholders).
    /// </summary>
    public static class Images_16x16
    {
        public const string Preview = "/SellaVia.Design;component/Images/16x16/Preview.png";
        public const string Print = "/SellaVia.Design;component/Images/16x16/Print.png";
        public const string Page = "/SellaVia.Design;component/Images/16x16/Page.png";
        public const string Partslist = "/SellaVia.Design;component/Images/16x16/Partslist.png";
        public const string Refresh = "/SellaVia.Design;component/Images/16x16/Refresh.png";
        public const string DefaultLayout = "/SellaVia.Design;component/Images/16x16/DefaultLayout.png";
        public const string OldLayout = "/SellaVia.Design;component/Images/16x16/OldLayout.png";
        public const string Open = "/SellaVia.Design;component/Images/16x16/Open.png";
        public const string Save = "/SellaVia.Design;component/Images/16x16/Save.png";
    }
}
