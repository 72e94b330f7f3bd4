/*
 * Shows the project view model and refreshes its bindings whenever the model raises Update or the
 * application language changes. The refresh clears DataContext and sets the same object back,
 * which makes every binding re-read its source, for example to pick up text in the new culture. On
 * load the page attaches to the shared culture command from CommandProvider and refreshes
 * immediately. On unload it detaches, so the command no longer calls into the page.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Globalization;
using SOLRITO.ViewModel;
using SOLRITO.Windows.Commands;
using SellaVia.Common;
using SellaVia.WPF.Controlls;

namespace SOLRITO.Windows.Pages.Project
{
	/// <summary>
	/// ProjectPage.xaml の相互作用ロジック
	/// </summary>
	public partial class ProjectPage : UserControl
	{
        /// <summary>
        /// LanguageChangeCommand Dependency Property
        /// </summary>
        public static readonly DependencyProperty LanguageChangeCommandProperty =
            DependencyProperty.Register("LanguageChangeCommand", typeof(ILanguageChangeCommand), typeof(ProjectPage),
            new FrameworkPropertyMetadata((ILanguageChangeCommand)null,
                new PropertyChangedCallback(LanguageCommand)));
        /// <summary>
        /// One delegate instance is kept, so the setter removes exactly the handler it added.
        /// </summary>
        private LanguageChangeEventHandler m_languageChangedEventHandler;

		public ProjectPage()
		{
			this.InitializeComponent();
			ProjectViewModel vm = new ProjectViewModel();
            this.DataContext = vm;
            vm.Update += new EventHandler(vm_Update);
            m_languageChangedEventHandler = new LanguageChangeEventHandler(OnLanguageChanged);
		}

        /// <summary>
        /// Update
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void vm_Update(object sender, EventArgs e)
        {
            DoUpdate();
        }

        /// <summary>
        /// ページロード
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            // CultureChangeコマンドイベント取得
            LanguageChangeCommand = CommandProvider.cmdCultureChange;
            // 言語変更
            OnLanguageChanged(this, CommandProvider.cmdCultureChange.CurrentCulture, null);
        }

        /// <summary>
        /// 終了
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Page_Unloaded(object sender, RoutedEventArgs e)
        {
            LanguageChangeCommand = null;
        }

        private void DoUpdate()
        {
            Object vm = this.DataContext;
            // Setting null first is required: assigning the same object alone raises no change,
            // and the bindings would not refresh.
            this.DataContext = null;
            this.DataContext = vm;
        }

        /// <summary>
        /// LanguageChangeCommand Dependency Property
        /// </summary>
        private static void LanguageCommand(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            // SetValue has already stored e.NewValue when this runs, so the setter sees no change
            // and returns; when the CLR setter started the change, it does the subscribing itself
            // after SetValue.
            ProjectPage control = d as ProjectPage;
            if (control != null)
                control.LanguageChangeCommand = (ILanguageChangeCommand)e.NewValue;
        }

        /// <summary> 
        /// OnLanguageChanged 
        /// </summary>
        private void OnLanguageChanged(object sender, CultureInfo newCulture, 
            CultureInfo oldCulture)
        {
            Object vm = this.DataContext;
            this.DataContext = null;
            this.DataContext = vm;
        }

        /// <summary>
        /// 言語切替コマンドの依存関係プロパティ
        /// </summary>
        public ILanguageChangeCommand LanguageChangeCommand
        {
            get { return GetValue(LanguageChangeCommandProperty) as ILanguageChangeCommand; }
            set
            {
                // Order matters: the handler leaves the old command before the new value is stored
                // and joins the new one afterwards, and setting the same command twice changes
                // nothing.
                if (value != LanguageChangeCommand)
                {
                    if (LanguageChangeCommand != null)
                        LanguageChangeCommand.Executed -= m_languageChangedEventHandler;
                    SetValue(LanguageChangeCommandProperty, value);
                    if (value != null)
                        value.Executed += m_languageChangedEventHandler;
                }
            }
        }     
	}
}
