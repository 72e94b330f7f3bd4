/*
 * Holds one language choice: a CultureInfo, its display text and an icon image. All three are
 * fixed at construction and exposed read-only. The menu page uses Text as the item header,
 * ImageSource as the icon and CultureInfo as the language-change command parameter.
 */
using System.Windows;
using System.Windows.Media;

using System.Globalization;

namespace SOLRITO.ViewModel
{
    public class Country
    {
        #region Variables

        private ImageSource imageSource;
        private string text;
        private string culture = string.Empty;
        private CultureInfo cultureInfo;

        #endregion

        #region Constructurs

        public Country(CultureInfo cultureInfo, string text, ImageSource imageSource)
        {
            this.cultureInfo = cultureInfo;
            // Culture keeps the culture's Name from construction; a null cultureInfo throws here
            // because Name is read at once.
            this.culture = cultureInfo.Name;
            this.text = text;
            this.imageSource = imageSource;
        }

        #endregion

        #region Properties

        public string Culture
        {
            get
            {
                return culture;
            }
        }

        public CultureInfo CultureInfo
        {
            get
            {
                return cultureInfo;
            }
        }

        public ImageSource ImageSource
        {
            get
            {
                return imageSource;
            }
        }

        public string Text
        {
            get
            {
                return text;
            }
        }

        #endregion

    }
}
