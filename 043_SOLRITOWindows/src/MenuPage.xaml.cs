/*
 * Fills the page's menus with items built at run time: plug-ins at the top of the tools menu, one
 * entry per theme, and one entry per country for the language. All three builders run from the
 * constructor while isStart is still true. Page_Loaded then clears the flag and subscribes to the
 * culture-change command, and after that OnLanguageChanged relabels the plug-in items. Each
 * plug-in item stores its list index as a string Tag. The click handler and the relabeling both
 * use that Tag to find the plug-in again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Interop;

using SellaVia.Common;

using SOLRITO.ViewModel;
using SOLRITO.Project;
using SOLRITO.Windows.Commands;
using SOLRITO.Windows.Properties;
using SOLRITO.Contracts;

using IPlugInService = SOLRITO.Contracts.IPlugInService;

namespace SOLRITO.Windows
{
	/// <summary>
	/// MenuPage.xaml の相互作用ロジック
	/// </summary>
	public partial class MenuPage: InputPageBase
	{
		#region メンバ変数

		/// <summary>
		/// 起動最初かどうか
		/// true:起動時
		/// false:それ以外
		/// </summary>
		private bool isStart = true;

		/// <summary>
		/// 言語切替通知用のイベント処理デリゲート．
		/// </summary>
		private EventHandler m_languageChangedEventListener;

		#endregion

		#region コンストラクタ

		/// <summary>
		/// MenuPageの新しいインスタンスを初期化します．
		/// ※本メソッドはXAMLから呼び出されます．
		/// </summary>
        public MenuPage()
            : base(new UnitCasesViewModel())
        {
            // InitializeComponent must run first so that MnuTools, MnuThemes and MnuLanguage exist
            // before the builders add items to them.
            InitializeComponent();
            CreateLanguageMenu();
            CreateThemeMenuItems();

            CreatePlugInMenuItems();
			DoUpdate();
		}

		#endregion

		#region 初期化

		private void Page_Loaded(object sender, RoutedEventArgs e)
		{
			// With the flag cleared, the builder methods add nothing if they are called again
			// after the page has loaded.
			isStart = false;
			m_languageChangedEventListener = new EventHandler(OnLanguageChanged);
			// CanExecuteChanged of the culture command serves as the language-change signal, and
			// the handler is kept in a field.
			CommandProvider.cmdCultureChange.CanExecuteChanged += m_languageChangedEventListener;
		}

        private void CreatePlugInMenuItems()
        {
            IPlugInService plugInService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;

            // Nothing is added when the service is absent, its list is null or empty, or the page
            // has already loaded.
            if (plugInService != null && plugInService.List != null && plugInService.List.Count > 0 && isStart)
            {
                MenuItem plugInMenu = MnuTools;
                // The separator goes in at index 0 first, and the loop then inserts each plug-in
                // at index 0 in reverse order. With three plug-ins, 2, 1 and 0 are inserted in
                // turn, leaving 0, 1, 2, the separator, then the menu's existing items.
                plugInMenu.Items.Insert(0, new Separator());

                for (int i = plugInService.List.Count - 1; i >= 0; i--)
                {
                    MenuItem plugInMenuItem = new MenuItem();
                    // The plug-in name is used as a resource key, and the raw name is the fallback
                    // when no localized string is found.
                    string Name = Properties.Resources.ResourceManager.GetString(plugInService.List[i].Name);
                    if (Name != null)
                    {
                        plugInMenuItem.Header = Name;

                    }
                    else
                    {
                        plugInMenuItem.Header = plugInService.List[i].Name;

                    }
                        plugInMenuItem.Click += new RoutedEventHandler(plugInMenuItem_Click);
                    // The Tag is the index as text, such as "2", which plugInMenuItem_Click parses
                    // and OnLanguageChanged compares against.
                    plugInMenuItem.Tag = i.ToString();

                    plugInMenuItem.Icon = getImage((System.Drawing.Bitmap)plugInService.List[i].Image);
                    plugInMenu.Items.Insert(0, plugInMenuItem);
                }
                
            }

        }

        private void plugInMenuItem_Click(object sender, RoutedEventArgs e)
        {
            int index;
            // A Tag that does not parse as an integer leads to no action.
            if (Int32.TryParse((sender as MenuItem).Tag.ToString(), out index))
            {
                IPlugInService plugInService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;

                if (plugInService != null)
                {
                    // The parsed index is taken to point at the same list position the menu was
                    // built from.
                    plugInService.List[index].PlugIn.Activate(ApplicationServices.GetInstance());
                }
            }
        }

        public static Image getImage(System.Drawing.Bitmap source)
        {
            return new Image()
            {
                Source = loadBitmap(source)
            };
        }

        [System.Runtime.InteropServices.DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        public static BitmapSource loadBitmap(System.Drawing.Bitmap source)
        {
            // GetHbitmap creates a GDI bitmap handle, and the finally block frees it with
            // DeleteObject even if the conversion throws.
            IntPtr hBitmap = source.GetHbitmap();
            try
            {
                // Int32Rect.Empty converts the whole bitmap, and IntPtr.Zero passes no palette.
                return Imaging.CreateBitmapSourceFromHBitmap(
                          hBitmap,
                          IntPtr.Zero,
                          Int32Rect.Empty,
                          BitmapSizeOptions.FromEmptyOptions());
            }
            finally
            {
                DeleteObject(hBitmap);
            }
        }

        /// <summary>
        /// テーマメニューを作成します
        /// </summary>
        private void CreateThemeMenuItems()
		{
			if (this.ViewModel<UnitCasesViewModel>() != null && isStart)
			{
				foreach (string s in this.ViewModel<UnitCasesViewModel>().Themes)
				{
					MenuItem themeMenuItem = new MenuItem();
					themeMenuItem.Header = s;
					themeMenuItem.Click += new RoutedEventHandler(themeMenuItem_Click);
					themeMenuItem.Tag = s;
					// The initial check mark comes from the view model's current theme.
					themeMenuItem.IsChecked = this.ViewModel<UnitCasesViewModel>().IsSelectedTheme(s);
					this.MnuThemes.Items.Add(themeMenuItem);
				}
			}
		}

		/// <summary>
		/// テーマメニュークリック時の動作です
		/// </summary>
		private void themeMenuItem_Click(object sender, RoutedEventArgs e)
		{
			MenuItem item = sender as MenuItem;

			if (this.ViewModel<UnitCasesViewModel>() != null)
			{
				this.ViewModel<UnitCasesViewModel>().SelectTheme(item.Tag.ToString());
				// After a selection, every theme item's check mark is recomputed from the view
				// model, so the previously checked item becomes unchecked.
				foreach (MenuItem menuitem in this.MnuThemes.Items)
				{
					menuitem.IsChecked = this.ViewModel<UnitCasesViewModel>().IsSelectedTheme(menuitem.Tag.ToString());
				}
			}
		}

		/// <summary>
		/// 言語選択メニューを作成します．
		/// </summary>
		private void CreateLanguageMenu()
		{
			if (isStart)
			{
				foreach (Country country in this.ViewModel<UnitCasesViewModel>().CountryList)
				{
					MenuItem menuitem = new MenuItem();

					Image image = new Image();
					image.Margin = new Thickness(2);
					// The binding has no source of its own, so it resolves against the DataContext
					// set below, which is the country.
					image.SetBinding(Image.SourceProperty, new Binding("ImageSource"));

					menuitem.Icon = image;
					menuitem.SetBinding(MenuItem.HeaderProperty, new Binding("Text"));
					menuitem.DataContext = country;
					// The country's culture becomes the command parameter, so cmdCultureChange
					// receives the chosen culture when the item is clicked.
					menuitem.CommandParameter = country.CultureInfo;
					menuitem.Command = CommandProvider.cmdCultureChange;

					this.MnuLanguage.Items.Add(menuitem);
				}
			}
		}

		private void OnLanguageChanged(object sender, EventArgs e)
		{
            IPlugInService plugInService = ApplicationServices.GetInstance().GetService(typeof(IPlugInService)) as IPlugInService;

            if (plugInService != null && plugInService.List != null && plugInService.List.Count > 0)
            {
                MenuItem plugInMenu = MnuTools;

                for (int i = plugInService.List.Count - 1; i >= 0; i--)
                {
                    // OfType skips the separator, and the match compares the Tag object with the
                    // index string written when the item was built.
                    MenuItem plugInMenuItem = plugInMenu.Items.OfType<MenuItem>().Where((MenuItem item) => { return i.ToString().Equals(item.Tag); }).FirstOrDefault();

                     // Looking the resource up again after the culture change gives the header the
                     // new language's text, or the raw name if there is none.
                     string Name = Properties.Resources.ResourceManager.GetString(plugInService.List[i].Name);
                    if (Name != null)
                    {
                        plugInMenuItem.Header = Name;

                    }
                    else
                    {
                        plugInMenuItem.Header = plugInService.List[i].Name;

                    }
                }
            }
		}

        #endregion
    }
}
