/*
 * Implements the About dialog: the constructor binds the window to a new AboutViewModel,
 * OkButton_Click closes it, and two hyperlink handlers launch the text shown in a link through the
 * shell, either as an e-mail address or as a web address.
 */
#region using

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Diagnostics;
using SOLRITO.ViewModel;

#endregion
namespace SOLRITO.Windows
{
    /// <summary>
    /// AboutWindow.xaml 的交互逻辑
    /// </summary>
    public partial class AboutWindow : Window
    {
        #region 构造函数

        /// <summary>
        /// 构造实例
        /// </summary>
        public AboutWindow()
        {
            InitializeComponent();
            // The XAML bindings resolve against this view model, so it is assigned after
            // InitializeComponent has built the elements.
            this.DataContext = new AboutViewModel();
        }

        #endregion

        #region Ok_Click

        /// <summary>
        /// OkButton_Click
        /// </summary>
        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        #endregion

        #region MailHyperlink_Click

        private void MailHyperlink_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The address is read from the link's first inline, which must be a Run; for any
                // other inline the cast throws inside the try block and lands in the catch.
                Process.Start("mailto:" + ((Run)((Hyperlink)sender).Inlines.FirstInline).Text);
            }
            catch (Exception exception)
            {
                // The failure text is shown with the clicked address as the caption.
                MessageBox.Show(exception.Message, ((Run)((Hyperlink)sender).Inlines.FirstInline).Text, MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        #endregion

        #region InternetHyperlink_Click

        private void InternetHyperlink_Click(object sender, RoutedEventArgs e)
        {
            // The link text itself is passed to Process.Start, so the displayed Run text must be a
            // complete address that the shell can open.
            Process.Start(((Run)((Hyperlink)sender).Inlines.FirstInline).Text);
        }

        #endregion
    }
}
