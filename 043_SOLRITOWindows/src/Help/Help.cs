/*
 * Adds F1-style help to every WPF FrameworkElement. The static constructor registers the Filename
 * and Keyword attached properties and a class-level binding of ApplicationCommands.Help to the
 * CanExecute and Executed handlers. Executed reads the command parameter to choose search, index
 * or contents. Otherwise it resolves a keyword from the source element or its visual ancestors and
 * opens a topic or keyword page. Every help call goes through WinForms ShowHelp with the path from
 * FindFilename. Because the binding is made in the static constructor, it exists only once some
 * member of this class has been touched.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Forms;

namespace SOLRITO.Windows.Help
{
	/// <summary>
	/// Help コマンドを実装したヘルパクラス
	/// </summary>
	public static class Help
	{
		/// <summary>
		/// ヘルプファイル名を格納する添付プロパティ
		/// </summary>
		public static readonly DependencyProperty FilenameProperty;

		/// <summary>
		/// ヘルプキーワードを格納する添付プロパティ
		/// </summary>
		public static readonly DependencyProperty KeywordProperty;

		/// <summary>
		/// 静的コンストラクタ
		/// </summary>
		static Help()
		{
			// 添付プロパティを登録
			FilenameProperty = DependencyProperty.RegisterAttached("Filename", typeof(string), typeof(SOLRITO.Windows.Help.Help));
			KeywordProperty = DependencyProperty.RegisterAttached("Keyword", typeof(string), typeof(SOLRITO.Windows.Help.Help));

			// ヘルプコマンドを登録
			CommandManager.RegisterClassCommandBinding(typeof(FrameworkElement),
				new CommandBinding(ApplicationCommands.Help, Executed, CanExecute));
		}

		/// <summary>
		/// ヘルプファイル名を取得する
		/// </summary>
		/// <param name="d">取得対象コントロール</param>
		/// <returns></returns>
		public static string GetFilename(DependencyObject d)
		{
			return (string)d.GetValue(FilenameProperty);
		}

		/// <summary>
		/// ヘルプファイル名を設定する
		/// </summary>
		/// <param name="d">設定対象コントロール</param>
		/// <param name="value">設定したいヘルプファイル名</param>
		public static void SetFilename(DependencyObject d, string value)
		{
			d.SetValue(FilenameProperty, value);
		}

		/// <summary>
		/// ヘルプキーワードを取得する
		/// </summary>
		/// <param name="d">取得対象コントロール</param>
		/// <returns></returns>
		public static string GetKeyword(DependencyObject d)
		{
			return (string)d.GetValue(KeywordProperty);
		}

		/// <summary>
		/// ヘルプキーワードを設定する
		/// </summary>
		/// <param name="d">設定対象コントロール</param>
		/// <param name="value">設定したいヘルプキーワード</param>
		public static void SetKeyword(DependencyObject d, string value)
		{
			d.SetValue(KeywordProperty, value);
		}

        /// <summary>
        /// 指定したトビック番号のヘルプを表示する
        /// </summary>
        /// <param name="topic_IDs">表示するトピック番号</param>
        public static void Show(string topic_IDs)
        {
            // A new parentless WinForms control serves as the help window's parent; the topic
            // string is passed through unchanged, whereas Executed first normalises numbers.
            System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(null), System.Windows.Forms.HelpNavigator.TopicId, topic_IDs);
        }

		/// <summary>
		/// Help コマンド実行可能判定メソッド
		/// </summary>
		/// <param name="sender">イベント発生元</param>
		/// <param name="args">イベント引数</param>
		private static void CanExecute(object sender, CanExecuteRoutedEventArgs args)
		{
			// args.CanExecute starts false and is set only here, so a sender that is not a
			// FrameworkElement leaves the command disabled.
			FrameworkElement element = sender as FrameworkElement;
			// ヘルプファイル名が設定されていたらコマンド実行可能
			if (element != null
				&& !string.IsNullOrEmpty(SOLRITO.Windows.Help.Help.FindFilename(element)))
			{
				args.CanExecute = true;
			}
			
		}

		/// <summary>
		/// Helpコマンド実行メソッド
		/// </summary>
		/// <param name="sender">イベント発生元</param>
		/// <param name="args">イベント引数</param>
		private static void Executed(object sender, ExecutedRoutedEventArgs args)
		{
			try
			{
				// OriginalSource is the element where the command began, such as the focused
				// control, while sender is the element whose class binding is handling it.
				DependencyObject ctrl = args.OriginalSource as DependencyObject;
				string paramStr = string.Empty;
				if (args.Parameter != null)
					paramStr = args.Parameter.ToString();

				// A missing parameter becomes the empty string and so falls through to the keyword
				// branch.
				switch (paramStr)
				{
					
					case "Search":
						System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(ctrl), System.Windows.Forms.HelpNavigator.Find, "");
						break;
					case "Index" :
						System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(ctrl), System.Windows.Forms.HelpNavigator.Index);
						break;
					case "Content":
						System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(ctrl), System.Windows.Forms.HelpNavigator.TableOfContents);
						break;
					default:
						// キーワード指定があればそれを、無ければ親のコントロールからキーワードを取得
						string keyword = GetKeyword(ctrl);
						// Only an unset Keyword (null) triggers the ancestor search, which starts
						// at the parent of sender; an explicit empty string on the source skips it
						// and opens the file without a topic.
						if (keyword == null)
							keyword = FindKeyword(sender as DependencyObject);
						if (!string.IsNullOrEmpty(keyword))
						{
                            // A numeric keyword is a topic ID: for example "0042" parses to 42 and
                            // is sent as "42", while text like "Printing" is looked up as an index
                            // keyword instead.
                            int iKeywordId = -1;
                            // 数値に変換できなければ、キーワードを、変換できればトピック番号をキーに指定してヘルプを表示
                            if (int.TryParse(keyword, out iKeywordId))
                                System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(null), System.Windows.Forms.HelpNavigator.TopicId, iKeywordId.ToString());
                            else
                                System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(ctrl), keyword);
						}
						else
						{
                            // No keyword was found anywhere, since FindKeyword returned "", so the
                            // help file opens at its default page.
                            System.Windows.Forms.Help.ShowHelp(new System.Windows.Forms.Control(), FindFilename(ctrl));
						}
									 
						break;
				}
			}
			catch (Exception ex)
			{
				// Any exception from the help calls or property lookups is reported in an error
				// box titled SOLRITO and is not rethrown.
				System.Windows.MessageBox.Show(ex.Message, "SOLRITO", MessageBoxButton.OK, MessageBoxImage.Error);
			}
		}

		/// <summary>
		/// 指定したコントロールの親のヘルプ用キーワード指定を取得する
		/// </summary>
		/// <param name="sender">指定したコントロール</param>
		/// <returns>親のヘルプ用キーワード</returns>
		private static string FindKeyword(DependencyObject sender)
		{
			if (sender != null)
			{
				// 親コントロールがいなかったらループを抜ける
				DependencyObject parent = VisualTreeHelper.GetParent(sender);
				// Each call checks one ancestor and recurses upward; the first non-null Keyword
				// wins, even an empty one.
				if (parent != null)
				{
					// パネルからKeywordの添付プロパティを取得
					string keyword = GetKeyword(parent);

					// パネルからKeywordを取得できなかったらさらに親も検索
					if (keyword == null)
						return FindKeyword(parent);					
					else
						return keyword;
				}				
			}
		    // Returned for a null start or when no ancestor sets Keyword, so callers treat empty
		    // as not found.
		    return "";
		}

		/// <summary>
		/// 指定したコントロールの親のヘルプファイル名を取得する
		/// </summary>
		/// <param name="sender">指定したコントロール</param>
		/// <returns>親のヘルプファイル名</returns>
		private static string FindFilename(DependencyObject sender)
		{
			String helpFilePath = string.Empty;
            // The argument is not used; the path depends only on the startup folder and the
            // resource name: the file in the folder Help beside the program.
            helpFilePath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath.Trim(), "Help", SOLRITO.Windows.Properties.Resources.HelpFile);
            return helpFilePath;
		}
	}

}
