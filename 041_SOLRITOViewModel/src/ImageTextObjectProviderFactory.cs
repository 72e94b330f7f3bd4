/*
 * Builds ImageTextObjectProvider objects for the overview input combo boxes. Each one pairs a
 * display text and an image resource path with the value it stands for. Each create overload calls
 * one text helper and one image helper for its type, then passes both results and the original
 * value to the provider constructor. Texts come from localized resource classes, from fixed
 * literals or from ToString. Image paths are WPF pack-style component paths into the HDB.Windows
 * assembly. Most helpers throw ArgumentException for an unlisted value, while the HDBArt helpers
 * fall back to defaults and the bond proof image helper returns null.
 */
using System;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Project;
using SellaVia.Common;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Objekte für die Combo-Boxen in der Übersichtseigabe zur Eingabe
    /// </summary>
    internal static class ImageTextObjectProviderFactory
    {
        /// <summary>
        /// The text and image are both computed from the same code object before the provider is
        /// constructed. If its country has no flag case, the image helper throws and this overload
        /// returns no provider at all.
        /// </summary>
        internal static ImageTextObjectProvider<IDesignCode> create(IDesignCode code)
        {
            return new ImageTextObjectProvider<IDesignCode>(getDesignCodeText(code), getDesignCodeImageSource(code), code);
        }

        /// <summary>
        /// The text is whatever the IDesignCode implementation returns from ToString. No resource
        /// lookup happens here, so this text does not change with the UI language the way the other
        /// helpers' texts do.
        /// </summary>
        private static string getDesignCodeText(IDesignCode code)
        {
            return code.ToString();
        }

        /// <summary>
        /// Each supported country code maps to a flag image in the SOLRITO.Windows assembly; an
        /// unlisted ContryCode throws ArgumentException, so a new country needs a case here before
        /// it can show in the combo box.
        /// </summary>
        private static string getDesignCodeImageSource(IDesignCode code)
        {
            // ContryCode is cast to EDesignCode, so it must hold a value of that enum. For
            // example, a code whose ContryCode casts to EDesignCode.GER gets Germany.bmp, and ECC
            // gets the EU flag.
            switch ((EDesignCode)code.ContryCode)
            {
                case EDesignCode.ECC:
                    return @"/HDB.Windows;component/Images/Flags/EU.bmp";
                case EDesignCode.NED:
                    return @"/HDB.Windows;component/Images/Flags/Niederlande.bmp";
                case EDesignCode.BEL:
                    return @"/HDB.Windows;component/Images/Flags/Belgien.bmp";
                case EDesignCode.FRA:
                    return @"/HDB.Windows;component/Images/Flags/FRA.bmp";
                case EDesignCode.ESP:
                    return @"/HDB.Windows;component/Images/Flags/Spanien.bmp";
                case EDesignCode.HUN:
                    return @"/HDB.Windows;component/Images/Flags/Ungarn.bmp";
                case EDesignCode.ITA:
                    return @"/HDB.Windows;component/Images/Flags/ITA.bmp";
                case EDesignCode.CHE:
                    return @"/HDB.Windows;component/Images/Flags/Swiss.bmp";
                case EDesignCode.CZE:
                    return @"/HDB.Windows;component/Images/Flags/CSR.bmp";
                case EDesignCode.AUT:
                    return @"/HDB.Windows;component/Images/Flags/Austria.bmp";
                case EDesignCode.GBR:
                    return @"/HDB.Windows;component/Images/Flags/GBR.bmp";
                case EDesignCode.SWE:
                    return @"/HDB.Windows;component/Images/Flags/Sweden.bmp";
                case EDesignCode.NOR:
                    // NOR is the only flag loaded as a PNG; every other case points at a .bmp
                    // file.
                    return @"/HDB.Windows;component/Images/Flags/NOR.png";
                case EDesignCode.POL:
                    return @"/HDB.Windows;component/Images/Flags/Polen.bmp";
                case EDesignCode.GER:
                    return @"/HDB.Windows;component/Images/Flags/Germany.bmp";
                default:
                    // The second argument sets ArgumentException.ParamName to "code", the
                    // parameter of getDesignCodeImageSource.
                    throw new ArgumentException(@"Norm nicht gefunden", "code");
            }
        }

        /// <summary>
        /// da interne Schlüssel an die Oberfläche geleitet werden, ist diese Factory nicht mehr notwendig
        /// gefunden werden sollte die Verwendung
        /// </summary>
        /// <param name="typ"></param>
        /// <returns></returns>
        [Obsolete("Objekte an die Oberfläche geben und nicht ImageTextObjectProvider; WPF-Konverter sollten eingesetzt werden")]
        internal static ImageTextObjectProvider<SlabTyp> create(SlabTyp typ)
        {
            // The text helper runs first, so an unlisted slab type throws from getSlabTypeText
            // before the image path is looked up.
            return new ImageTextObjectProvider<SlabTyp>(getSlabTypeText(typ), getSlabTypeImageSource(typ), typ);
        }

        /// <summary>
        /// Unlike the other text helpers this one is internal, so other classes in the assembly can
        /// get the slab type label without building a provider. BottomPlate is labelled with the
        /// FloorSlab resource string.
        /// </summary>
        internal static string getSlabTypeText(SlabTyp typ)
        {
            switch (typ)
            {
                case SlabTyp.BottomPlate: return GeneralRessource.FloorSlab;
                case SlabTyp.CastInSituSlab: return GeneralRessource.CastInSituSlab;
                case SlabTyp.PrefabricatedSlab: return GeneralRessource.PrefabricatedSlab;
                case SlabTyp.SingleFoundation: return GeneralRessource.SingleFoundation;
                default:
                    throw new ArgumentException(@"Plattentyp nicht gefunden", "typ");
            }
        }

        /// <summary>
        /// The cases mirror the four in getSlabTypeText. A new SlabTyp value needs a case in both
        /// switches, or create throws for it.
        /// </summary>
        private static string getSlabTypeImageSource(SlabTyp typ)
        {
            switch (typ)
            {
                case SlabTyp.BottomPlate:
                    return @"/HDB.Windows;component/Images/SlabTypes/Bodenplatte.bmp";
                case SlabTyp.CastInSituSlab:
                    return @"/HDB.Windows;component/Images/SlabTypes/Ortbetondecke.bmp";
                case SlabTyp.PrefabricatedSlab:
                    return @"/HDB.Windows;component/Images/SlabTypes/Elementdecke.bmp";
                case SlabTyp.SingleFoundation:
                    return @"/HDB.Windows;component/Images/SlabTypes/Einzelfundament.bmp";
                default:
                    throw new ArgumentException(@"Plattentyp nicht gefunden", "typ");
            }
        }
        /// <summary>
        /// da interne Schlüssel an die Oberfläche geleitet werden, ist diese Factory nicht mehr notwendig
        /// gefunden werden sollte die Verwendung
        /// </summary>
        /// <param name="placing"></param>
        /// <returns></returns>
        [Obsolete("Objekte an die Oberfläche geben und nicht ImageTextObjectProvider; WPF-Konverter sollten eingesetzt werden")]
        internal static ImageTextObjectProvider<EElementPlacing> create(EElementPlacing placing)
        {
            // Both helpers accept only UP and DOWN; any other EElementPlacing value throws
            // ArgumentException from the text helper first.
            return  new ImageTextObjectProvider<EElementPlacing>(getElementPlacingText(placing), getElementPlacingImageSource(placing), placing);
        }
        
        /// <summary>
        /// UP maps to the localized "Top" string and DOWN to "Bottom" from GeneralRessource.
        /// </summary>
        private static string getElementPlacingText(EElementPlacing placing)
        {
            switch (placing)
            {
                case EElementPlacing.UP:
                    return GeneralRessource.Top;
                case EElementPlacing.DOWN:
                    return GeneralRessource.Bottom;
                default:
                    throw new ArgumentException(@"Einbaulage nicht gefunden", "placing");
            }
        }

        /// <summary>
        /// The two images show installation from above and from below, matching UP and DOWN in the
        /// text helper.
        /// </summary>
        private static string getElementPlacingImageSource(EElementPlacing placing)
        {
            switch (placing)
            {
                case EElementPlacing.UP:
                    return @"/HDB.Windows;component/Images/BuildInSite/Einbau_von_oben.bmp";
                case EElementPlacing.DOWN:
                    return @"/HDB.Windows;component/Images/BuildInSite/Einbau_von_unten.bmp";
                default:
                    throw new ArgumentException(@"Einbaulage nicht gefunden", "placing");
            }
        }

        /// <summary>
        /// da interne Schlüssel an die Oberfläche geleitet werden, ist diese Factory nicht mehr notwendig
        /// gefunden werden sollte die Verwendung
        /// </summary>
        /// <param name="typ"></param>
        /// <returns></returns>
        [Obsolete("Objekte an die Oberfläche geben und nicht ImageTextObjectProvider; WPF-Konverter sollten eingesetzt werden")]
        internal static ImageTextObjectProvider<HDBArt> create(HDBArt typ)
        {
            // Both helpers have non-throwing defaults, so this overload succeeds for every HDBArt
            // value. For example, HDBZ gives "SOLRITO-Z" with HDB-Z.ico, while an unlisted value
            // gives its name with the HDB2er3er icon.
            return new ImageTextObjectProvider<HDBArt>(getSOLRITOTypeText(typ), getSOLRITOTypeImageSource(typ), typ);
        }
        
        /// <summary>
        /// Unlike the other text helpers this never throws: an unlisted SOLRITOArt falls back to
        /// its enum name.
        /// </summary>
        private static string getSOLRITOTypeText(HDBArt typ)
        {
            // Three cases return fixed literals instead of resource strings, so those labels read
            // the same in every UI language.
            switch (typ)
            {
                case HDBArt.HDB2er3er:
                    return GeneralRessource.SOLRITO2er3er;
                case HDBArt.HDBcomplete:
                    return GeneralRessource.HDBcomplete;
                case HDBArt.LANLADEX_RISS_31:
                    return "RISS-DL";
                case HDBArt.SchubkopfAussen:
                    return GeneralRessource.SOLRITOSteelShearHead;
                case HDBArt.HDB_F:
                    return "SOLRITO-F";
                case HDBArt.HDBZ:
                    return "SOLRITO-Z";
                default :
                    // Concatenating with an empty string calls the enum's ToString. This yields
                    // the member name, or the plain number if the value is not a named member.
                    return ""+typ;
            }
        }
        
        /// <summary>
        /// Unlisted SOLRITOArt values fall back to the HDB2er3er icon instead of throwing,
        /// matching the text fallback.
        /// </summary>
        private static string getSOLRITOTypeImageSource(HDBArt typ)
        {
            // Icons are mixed: the RISS entries use .png files and the rest use .ico files.
            switch (typ)
            {
                case HDBArt.HDB2er3er:
                    return @"/HDB.Windows;component/Images/ElementTypes/HDB2er3er.ico";
                case HDBArt.HDBcomplete:
                    return @"/HDB.Windows;component/Images/ElementTypes/HDBComplete.ico";
                case HDBArt.HDB_F:
                    return @"/HDB.Windows;component/Images/ElementTypes/HDB-F.ico";
                case HDBArt.LANLADEX_RISS_31:
                    return @"/HDB.Windows;component/Images/ElementTypes/RISS-DL.png";
                case HDBArt.SchubkopfAussen:
                    return @"/HDB.Windows;component/Images/ElementTypes/RISS-Stern.png";
                case HDBArt.HDBZ:
                    return @"/HDB.Windows;component/Images/ElementTypes/HDB-Z.ico";
                default:
                    return @"/HDB.Windows;component/Images/ElementTypes/HDB2er3er.ico";
            }
        }

        /// <summary>
        /// da interne Schlüssel an die Oberfläche geleitet werden, ist diese Factory nicht mehr notwendig
        /// gefunden werden sollte die Verwendung
        /// </summary>
        /// <param name="proofType"></param>
        /// <returns></returns>
        [Obsolete("Objekte an die Oberfläche geben und nicht ImageTextObjectProvider; WPF-Konverter sollten eingesetzt werden")]
        internal static ImageTextObjectProvider<EBondProofTypes> create(EBondProofTypes proofType)
        {
            // The image helper yields null, so every bond proof provider carries only text; an
            // unlisted proof type still throws from the text helper.
            return new ImageTextObjectProvider<EBondProofTypes>(getBondProofTypeText(proofType), getBondProofTypeImageSource(proofType), proofType);
        }

        private static string getBondProofTypeText(EBondProofTypes proofType)
        {
            switch (proofType)
            {
                case EBondProofTypes.HdbOptionalLatticeGriders:
                    // These labels come from LatticeBeamRessource rather than GeneralRessource.
                    return LatticeBeamRessource.HdbOptionalLatticeGriders;
                case EBondProofTypes.HdbWithoutLatticeGriders:
                    return LatticeBeamRessource.HdbWithoutLatticeGriders;
                case EBondProofTypes.LatticeGridersOnly:
                    return LatticeBeamRessource.LatticeGridersOnly;
                default:
                    throw new ArgumentException(@"Verbundnachweisart nicht gefunden", "proofType");
            }
        }

        private static string getBondProofTypeImageSource(EBondProofTypes proofType)
        {
            // No image is defined for any proof type, and the parameter is not read.
            return null;
        }

        /// <summary>
        /// da interne Schlüssel an die Oberfläche geleitet werden, ist diese Factory nicht mehr notwendig
        /// gefunden werden sollte die Verwendung
        /// </summary>
        /// <param name="alignment"></param>
        /// <returns></returns>
        [Obsolete("Objekte an die Oberfläche geben und nicht ImageTextObjectProvider; WPF-Konverter sollten eingesetzt werden")]
        internal static ImageTextObjectProvider<SOLRITO.Contracts.HDBS.EAnchorAlignment> create(SOLRITO.Contracts.HDBS.EAnchorAlignment alignment)
        {
            // Both helpers accept only Plumb and Parallel; any other value throws
            // ArgumentException from the text helper first.
            return new ImageTextObjectProvider<SOLRITO.Contracts.HDBS.EAnchorAlignment>(getAnchorAlignmentText(alignment), getAnchorAlignmentImageSource(alignment), alignment);
        }

        private static string getAnchorAlignmentText(SOLRITO.Contracts.HDBS.EAnchorAlignment alignment)
        {
            switch (alignment)
            {
                case SOLRITO.Contracts.HDBS.EAnchorAlignment.Plumb:
                    // Plumb is labelled with the "Perpendicular" string from HDB_SRessource.
                    return HDB_SRessource.Perpendicular;
                case SOLRITO.Contracts.HDBS.EAnchorAlignment.Parallel:
                    return HDB_SRessource.Parallel;
                default:
                    throw new ArgumentException(@"Ankerausrichtung nicht gefunden", "alignment");
            }
        }

        /// <summary>
        /// Images for the two alignments sit under Images/HDBS/AnchorAlignment in the same assembly
        /// as the other icons.
        /// </summary>
        private static string getAnchorAlignmentImageSource(SOLRITO.Contracts.HDBS.EAnchorAlignment alignment)
        {
            switch (alignment)
            {
                case SOLRITO.Contracts.HDBS.EAnchorAlignment.Plumb:
                    return @"/HDB.Windows;component/Images/HDBS/AnchorAlignment/plumb.png";
                case SOLRITO.Contracts.HDBS.EAnchorAlignment.Parallel:
                    return @"/HDB.Windows;component/Images/HDBS/AnchorAlignment/parallel.png";
                default:
                    throw new ArgumentException(@"Ankerausrichtung nicht gefunden", "alignment");
            }
        }
    }
}
