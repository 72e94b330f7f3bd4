/*
 * Holds the absolute pack URIs of the flag images as string constants, so callers can load or bind
 * a flag by name instead of spelling out its path. The URIs name the SellaVia.Design assembly, so
 * they resolve the same way from any assembly in the application.
 */
namespace SellaVia.Design.Images.Media
{
    /// <summary>
    /// The 32 x 24 flags of countries and design codes, as pack URIs (they lie in this assembly
    /// under Images/Flags_32x24; blank placeholders).
    /// </summary>
    public static class Flags_32x24
    {
        /// <summary>
        /// Every value follows one pattern: the assembly, then ;component/Images/Flags_32x24/, then
        /// the constant's name plus .png. A new flag needs a matching image file in the assembly.
        /// Because these are const, callers compile the value in, so changing a path means
        /// rebuilding them.
        /// </summary>
        public const string GER = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/GER.png";
        public const string A = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/A.png";
        public const string USA = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/USA.png";
        public const string GBR = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/GBR.png";
        public const string SWE = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/SWE.png";
        public const string PL = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/PL.png";
        public const string NL = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/NL.png";
        /// <summary>
        /// BE_NL, BE_FR and BE (at 124) point to three different files, so each key gets its own
        /// image.
        /// </summary>
        public const string BE_NL = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/BE_NL.png";
        public const string NOR = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/NOR.png";
        public const string BE_FR = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/BE_FR.png";
        public const string Swiss = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/Swiss.png";
        public const string FRA = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/FRA.png";
        public const string ITA = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/ITA.png";
        public const string CSR = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/CSR.png";
        public const string EU = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/EU.png";
        public const string HUN = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/HUN.png";
        public const string SPA = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/SPA.png";
        public const string BE = "pack://application:,,,/SellaVia.Design;component/Images/Flags_32x24/BE.png";
    }
}
