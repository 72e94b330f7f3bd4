/*
 * Creates the application's shared commands once, in the static constructor, and keeps them in
 * read-only static fields for the views to use. The print and preview commands both receive the
 * singleton merged-printing service, while the culture command is created on its own. The
 * workplace manager is looked up as the view controller service. When that service is an
 * IWorkPlace, the class subscribes to its change event, and each switch to the "Project" workplace
 * executes the show-project routed command.
 */
using System;
using System.Windows.Input;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.WPF.Controlls;

namespace SOLRITO.Windows.Commands
{
    /// <summary>
    /// WPFの拡張コマンドのデリゲートが保持されるクラス
    /// </summary>
    public static class CommandProvider
    {
        #region Fields
        /// <summary>
        /// Null when the view controller service is missing or does not implement IWorkPlace; in
        /// that case no workplace event is subscribed.
        /// </summary>
        private static IWorkPlace workPlaceManager;

        /// <summary>
        /// プロジェクトエクスプローラの表示切替コマンド
        /// </summary>
        public static readonly RoutedUICommand cmdShowProjectExplorer;

        /// <summary>
        /// プロジェクト情報の表示コマンド
        /// </summary>
        public static readonly RoutedUICommand cmdShowProject;

        /// <summary>
        /// 言語変更コマンド
        /// </summary>
        public static readonly LanguageChangeCommand cmdCultureChange;

        /// <summary>
        /// プラスオプションコマンド
        /// </summary>
        public static readonly RoutedUICommand cmdPlusOptions;
        #endregion

        /// <summary>
        /// 帳票印字コマンド
        /// </summary>
        public static readonly System.Windows.Input.ICommand cmdMergePrint;

        /// <summary>
        /// 帳票発行プレビューコマンド
        /// </summary>
        public static readonly System.Windows.Input.ICommand cmdMergePreview;

        #region Constructor
        /// <summary>
        /// Staticコンストラクタ
        /// </summary>
        static CommandProvider()
        {
            cmdCultureChange = new LanguageChangeCommand();
            workPlaceManager = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IWorkPlace;
            cmdMergePrint = new MergePrintCommand(ApplicationServices.getSingletonService<IMergedPrintingService>());
            cmdMergePreview = new MergePreviewCommand(ApplicationServices.getSingletonService<IMergedPrintingService>());
            if (workPlaceManager != null)
            {
                workPlaceManager.WorkPlaceChanged += new IWorkPlace.WorkPlaceChangedEventHandler(workPlaceManager_WorkPlaceChanged);
            }
            cmdShowProjectExplorer = new RoutedUICommand("ProjectExplorer", "cmdShowProjectExplorer", typeof(CommandProvider));
            cmdShowProject = new RoutedUICommand("Project", "cmdShowProject", typeof(CommandProvider));
            cmdPlusOptions = new RoutedUICommand("PlusOptions", "cmdPlusOptions", typeof(CommandProvider));
        }

        /// <summary>
        /// ワークプレイスが変更したときのイベント
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void workPlaceManager_WorkPlaceChanged(object sender, EventArgs e)
        {
            if (workPlaceManager.WorkPlace == "Project")
            {
                // With a null target the routed command starts from the element that has keyboard
                // focus, so only a command binding on that route will act.
                cmdShowProject.Execute(null, null);
            }
        }
        #endregion
    }
}
