/*
 * Anchor option input page that hands its view model to InputPageBase and keeps its radio buttons
 * mutually exclusive in code, one pair for the Sa choice and three buttons for the Sb choice.
 */
#region using

using System.Windows.Controls;
using System.Windows;

#endregion

namespace SOLRITO.Windows
{
    /// <summary>
    /// AnchorOptionPage.xaml 的交互逻辑
    /// </summary>
    public partial class AnchorOptionPage : InputPageBase
    {
        #region 构造函数

        public AnchorOptionPage()
            : base(new SOLRITO.ViewModel.AnchorOptionPageViewModel())
        {
            InitializeComponent();
            // DoUpdate runs after InitializeComponent so that the named controls already exist.
            DoUpdate();
        }

        #endregion

        #region SaAutoRadioButton_Click

        /// <summary>
        /// SaAutoRadioButton_Click
        /// </summary>
        private void SaAutoRadioButton_Click(object sender, RoutedEventArgs e)
        {
            // This handler serves both Sa buttons: whichever one was clicked stays checked and the
            // other is cleared.
            if (sender == SaAutoRadioButton)
                SaInputRadioButton.IsChecked = false;
            else
                SaAutoRadioButton.IsChecked = false;
        }

        #endregion

        #region SbAutoRadioButton_Click

        /// <summary>
        /// SbAutoRadioButton_Click
        /// </summary>
        private void SbAutoRadioButton_Click(object sender, RoutedEventArgs e)
        {
            // Exactly the clicked button ends up checked; a sender that is none of the three would
            // leave all three unchecked.
            SbAutoRadioButton.IsChecked = sender == SbAutoRadioButton;
            SaSbEqualsRadioButton.IsChecked = sender == SaSbEqualsRadioButton;
            SbInputRadioButton.IsChecked = sender == SbInputRadioButton;
        }

        #endregion
    }
}
