/*
 * Turns values of several enums (ke column type, shear reinforcement input type, support type,
 * element type and placing direction) into icons for WPF bindings. All images are loaded once, in
 * the static constructor, from pack URIs into static readonly fields that every instance shares.
 * Convert tests the runtime type of the bound value and forwards it to the matching public mapping
 * method, which picks one of the cached images with a switch. Values outside a mapping give null,
 * except for the element type, which falls back to a default icon, and the placing direction,
 * which throws.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace SOLRITO.Windows
{
    internal class EnumTypeToImageSourceConverter : IValueConverter
    {
        /// <summary>
        /// Runs once, before the first use of the type. The images are loaded in five groups, each
        /// in its own try block whose exception is discarded; a failing resource leaves itself and
        /// the later fields of its group null, while the other groups still load.
        /// </summary>
        static EnumTypeToImageSourceConverter()
        {
            if (SIA262keInternal == null || SIA262keCorner == null || SIA262keEdge == null)
            {
                try
                {
                    SIA262keInternal = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/SIA262.ke.png");
                    SIA262keCorner = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/SIA262.keCorner.png");
                    SIA262keEdge = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/SIA262.keEdge.png");
                }
                catch (Exception)
                {
                }
            }

            if (LoadImageSource == null || AsImageSource == null || SIA262keEdge == null)
            {
                try
                {
                    LoadImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/HDBS/HDBSLoad.png");
                    AsImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/HDBS/HDBSAs.png");
                    ShearImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/HDBS/HDBSShear.png");
                }
                catch (Exception)
                {
                }
            }

            if (EndSupportImageSource == null || IntermediatesSupportsImageSource == null)
            {
                try
                {
                    EndSupportImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/HDBS/HDBSEndsupport.png");
                    IntermediatesSupportsImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/HDBS/HDBSIntermediasupport.png");
                }
                catch (Exception)
                {
                }
            }

            if (Hdb2er3erImageSource == null || HdbcompleteImageSource == null || HdbFImageSource == null ||
                RissImageSource == null || HdbSteelShearHeadImageSource == null || HdbZImageSource == null)
            {
                try
                {
                    Hdb2er3erImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/HDB2er3er.ico");
                    HdbcompleteImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/HDBComplete.ico");
                    HdbFImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/HDB-F.ico");
                    RissImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/RISS-DL.png");
                    HdbSteelShearHeadImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/RISS-Stern.png");
                    HdbZImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/ElementTypes/HDB-Z.ico");
                }
                catch (Exception)
                {
                }
            }

            if (PlacingUpImageSource == null || PlacingDownImageSource == null)
            {
                try
                {
                    PlacingUpImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/BuildInSite/Einbau_von_oben.bmp");
                    PlacingDownImageSource = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/BuildInSite/Einbau_von_unten.bmp");

                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Set only by the static constructor. A field stays null if its resource could not be
        /// loaded, and the mapping methods then return null for the values it covers.
        /// </summary>
        private static readonly ImageSource SIA262keInternal;
        private static readonly ImageSource SIA262keCorner;
        private static readonly ImageSource SIA262keEdge;
        private static readonly ImageSource LoadImageSource;
        private static readonly ImageSource AsImageSource;
        private static readonly ImageSource ShearImageSource;
        private static readonly ImageSource EndSupportImageSource;
        private static readonly ImageSource IntermediatesSupportsImageSource;
        private static readonly ImageSource Hdb2er3erImageSource;
        private static readonly ImageSource HdbcompleteImageSource;
        private static readonly ImageSource HdbFImageSource;
        private static readonly ImageSource RissImageSource;
        private static readonly ImageSource HdbSteelShearHeadImageSource;
        private static readonly ImageSource HdbZImageSource;

        private static readonly ImageSource PlacingUpImageSource;
        private static readonly ImageSource PlacingDownImageSource;

        /// <summary>
        /// Holds no instance state; all images live in the static fields.
        /// </summary>
        public EnumTypeToImageSourceConverter()
        {

        }

        /// <summary>
        /// The checks run in a fixed order and the first matching enum type wins; a null value or
        /// any other type returns null, so the target shows no image.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is ColumnTypeKeSIA)
            {
                return this.ColumnTypeKeSIAToImageSource((ColumnTypeKeSIA)value);
            }
            if (value is EShearReinforcementInputType)
            {
                return this.ShearReinforcementInputTypeToImageSource((EShearReinforcementInputType)value);
            }
            if (value is ESupportType)
            {
                return this.SupportTypeToImageSource((ESupportType)value);
            }
            if (value is HDBArt)
            {
                return this.HdbTypeToImageSource((HDBArt) value);
            }
            if (value is EElementPlacing)
            {
                return this.ElementPlacingToImageSource((EElementPlacing)value);
            }
            return null;
        }

        /// <summary>
        /// Always returns null; no image is mapped back to an enum value.
        /// </summary>
        public object ConvertBack(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture)
        {
            return null;
        }

        /// <summary>
        /// Internal, Corner and Edge each have their own image; any other value of the enum, such
        /// as an undefined cast integer, gives null.
        /// </summary>
        public ImageSource ColumnTypeKeSIAToImageSource(ColumnTypeKeSIA value)
        {
            switch (value)
            {
                case ColumnTypeKeSIA.Internal:
                    return SIA262keInternal;
                case ColumnTypeKeSIA.Corner:
                    return SIA262keCorner;
                case ColumnTypeKeSIA.Edge:
                    return SIA262keEdge;
            }
            return null;
        }

        /// <summary>
        /// Each of the three input modes has its own icon; any other value returns null.
        /// </summary>
        public ImageSource ShearReinforcementInputTypeToImageSource(EShearReinforcementInputType value)
        {
            switch (value)
            {
                case EShearReinforcementInputType.Calculation:
                    return LoadImageSource;
                case EShearReinforcementInputType.InputAswReq:
                    return AsImageSource;
                case EShearReinforcementInputType.InputVd:
                    return ShearImageSource;
            }
            return null;
        }

        /// <summary>
        /// Only the end and intermediate support types have icons; other values return null.
        /// </summary>
        public ImageSource SupportTypeToImageSource(ESupportType value)
        {
            switch (value)
            {
                case ESupportType.EndSupport:
                    return EndSupportImageSource;
                case ESupportType.IntermediatesSupports:
                    return IntermediatesSupportsImageSource;
            }
            return null;
        }


        /// <summary>
        /// Several element types share an icon: KNB and N use the 2er/3er icon, CNL and SRB use the
        /// RISS-DL image, and the three RISS types use the RISS-Stern image. Any type not listed
        /// also gets the 2er/3er icon, so this method returns null only if that image failed to
        /// load.
        /// </summary>
        public ImageSource HdbTypeToImageSource(HDBArt value)
        {
            switch (value)
            {
                case HDBArt.KNB:
                case HDBArt.N:
                    return Hdb2er3erImageSource;
                case HDBArt.URB:
                    return HdbcompleteImageSource;
                case HDBArt.CN:
                    return HdbFImageSource;
                case HDBArt.CNL:
                case HDBArt.SRB:
                    return RissImageSource;
                case HDBArt.RISSDL:
                case HDBArt.RISSDS:
                case HDBArt.RISSQUSA:
                    return HdbSteelShearHeadImageSource;
                case HDBArt.HDBZ:
                    return HdbZImageSource;
                default:
                    return Hdb2er3erImageSource;
            }
        }

        /// <summary>
        /// Unlike the other mappings, an unknown placing value throws ArgumentException instead of
        /// returning null; because Convert calls this method directly, such a value makes the
        /// binding's conversion throw.
        /// </summary>
        public ImageSource ElementPlacingToImageSource(EElementPlacing value)
        {
            switch (value)
            {
                case EElementPlacing.UP:
                    return PlacingUpImageSource;
                case EElementPlacing.DOWN:
                    return PlacingDownImageSource;
            }
            throw new ArgumentException("Einbaulage nicht gefunden", "placing");
        }
    }
}
