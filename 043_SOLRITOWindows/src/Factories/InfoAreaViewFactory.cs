/*
 * Supplies the info area view: one InfoAreaPage is created with the factory, and MainControl
 * returns that same page on every read.
 */
using System.Windows;
using SellaVia.WPF.Controlls;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.Windows.Factories
{
    public class InfoAreaViewFactory : IViewAreaWPF
    {
        public System.Windows.FrameworkElement MainControl
        {
            get
            {
                return infoPage;
            }
        }
        InfoAreaPage infoPage = new InfoAreaPage();

        #region コンストラクタ
        public InfoAreaViewFactory()
        {
        }
        #endregion
    }
}
