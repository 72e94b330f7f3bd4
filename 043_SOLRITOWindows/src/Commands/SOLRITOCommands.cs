/*
 * Declares the application's routed commands as static singletons. The static constructor creates
 * each one, and read-only properties hand out that same instance, so menus, buttons, key bindings
 * and command bindings all refer to one object. Each RoutedUICommand gets display text, a name and
 * this class as its owner type. Only Calculation receives a keyboard shortcut here.
 * SIAViewPDFExcelForms is the one entry that uses a custom command type rather than a
 * RoutedUICommand.
 */
using System.Windows.Input;
using System.Windows;

namespace SOLRITO.Windows.Commands
{
    /// <summary>
    /// Has only static members; every command is reached through its properties, and creating an
    /// instance adds nothing.
    /// </summary>
    public class SOLRITOCommands
    {
        #region Fields

        /// <summary>
        /// Backing fields written once in the static constructor and read only by the matching
        /// properties.
        /// </summary>
        private static RoutedUICommand calculation;
        private static RoutedUICommand deleteCalculation;
        private static RoutedUICommand apply;
        private static RoutedUICommand back;
        private static RoutedUICommand forward;
        private static RoutedUICommand partsList;
        private static RoutedUICommand about;
        private static RoutedUICommand contact;
        private static RoutedUICommand registration;
        private static RoutedUICommand log;
        private static RoutedUICommand pageSettings;
        private static RoutedUICommand orderList;
        private static RoutedUICommand tenderSpecification;
        private static RoutedUICommand updateCheck;
        /// <summary>
        /// Unlike its neighbours this field has a custom command type, built by its parameterless
        /// constructor with no text, name or owner given here.
        /// </summary>
        private static SIAViewPDFExcelFormsCommand siaViewPDFExcelForms;
        private static RoutedUICommand options;
        private static RoutedUICommand printExport;
        private static RoutedUICommand cadExport;

        #endregion

        #region Constructor
        /// <summary>
        /// 静的コンストラクタ
        /// </summary>
        static SOLRITOCommands()
        {
            // The first argument is the text a menu or tooltip shows, the second is the command's
            // name, and the owner type SOLRITOCommands ties both to this class.
            calculation = new RoutedUICommand("Calculation", "Calculation", typeof(SOLRITOCommands));
            // Goes through the property, which reads the field just assigned, so this line must
            // stay after that assignment; placed earlier, the property would return null and
            // adding the gesture would throw. Ctrl+F5 then invokes Calculation wherever a command
            // binding for it lies on the route.
            Calculation.InputGestures.Add(new KeyGesture(Key.F5, ModifierKeys.Control));

            // Like every command here apart from Calculation, it gets no input gesture, so only
            // controls or bindings attached to it can raise it.
            deleteCalculation = new RoutedUICommand("DeleteCalculation", "DeleteCalculation", typeof(SOLRITOCommands));
            apply = new RoutedUICommand("Apply", "Apply", typeof(SOLRITOCommands));
            back = new RoutedUICommand("Back", "Back", typeof(SOLRITOCommands));
            forward = new RoutedUICommand("Forward", "Forward", typeof(SOLRITOCommands));
            partsList = new RoutedUICommand("PartsList", "PartsList", typeof(SOLRITOCommands));
            about = new RoutedUICommand("About", "About", typeof(SOLRITOCommands));
            contact = new RoutedUICommand("Contact", "Contact", typeof(SOLRITOCommands));
            registration = new RoutedUICommand("Registration", "Registration", typeof(SOLRITOCommands));
            log = new RoutedUICommand("Log", "Log", typeof(SOLRITOCommands));
            pageSettings = new RoutedUICommand("PageSettings", "PageSettings", typeof(SOLRITOCommands));
            orderList = new RoutedUICommand("OrderList", "OrderList", typeof(SOLRITOCommands));
            tenderSpecification = new RoutedUICommand("TenderSpecification", "TenderSpecification", typeof(SOLRITOCommands));
            updateCheck = new RoutedUICommand("UpdateCheck", "UpdateCheck", typeof(SOLRITOCommands));
            // Created alongside the routed commands so the property returns the same instance on
            // every read.
            siaViewPDFExcelForms = new SIAViewPDFExcelFormsCommand();
            options = new RoutedUICommand("Options", "Options", typeof(SOLRITOCommands));
            printExport = new RoutedUICommand("PrintExport", "PrintExport", typeof(SOLRITOCommands));
            cadExport = new RoutedUICommand("CADExport", "CADExport", typeof(SOLRITOCommands));
            // A getter-only auto-property can be assigned only in this static constructor; its
            // display text differs from its name, RefreshAllPositions.
            RefreshAllPositions = new RoutedUICommand("Refres all positions", "RefreshAllPositions", typeof(SOLRITOCommands));
        }
        #endregion
        
        /// <summary>
        /// 再計算
        /// </summary>
        public static RoutedUICommand Calculation
        {
            // Each getter returns the one instance created by the static constructor, so comparing
            // commands by reference works across the application.
            get { return SOLRITOCommands.calculation; }
        }

        /// <summary>
        /// 計算結果のクリア
        /// </summary>
        public static RoutedUICommand DeleteCalculation
        {
            get { return SOLRITOCommands.deleteCalculation; }
        }

        /// <summary>
        /// 修正内容を申請シートに反映
        /// </summary>
        public static RoutedUICommand Apply
        {
            get { return SOLRITOCommands.apply; }
        }

        /// <summary>
        /// 前の画面に戻る
        /// </summary>
        public static RoutedUICommand Back
        {
            get { return SOLRITOCommands.back; }
        }

        /// <summary>
        /// 次の画面に進む
        /// </summary>
        public static RoutedUICommand Forward
        {
            get { return SOLRITOCommands.forward; }
        }

        /// <summary>
        /// 部品表画面を開く
        /// </summary>
        public static RoutedUICommand PartsList
        {
            get { return SOLRITOCommands.partsList; }
        }

        /// <summary>
        /// バージョン情報画面を開く
        /// </summary>
        public static RoutedUICommand About
        {
            get { return SOLRITOCommands.about; }
        }

        /// <summary>
        /// 連絡先画面を開く
        /// </summary>
        public static RoutedUICommand Contact
        {
            get { return SOLRITOCommands.contact; }
        }

        /// <summary>
        /// 来歴画面を開く
        /// </summary>
        public static RoutedUICommand Registration
        {
            get { return SOLRITOCommands.registration; }
        }

        /// <summary>
        /// ログ画面を開く
        /// </summary>
        public static RoutedUICommand Log
        {
            get { return SOLRITOCommands.log; }
        }
        /// <summary>
        /// ページ設定画面を開く
        /// </summary>
        public static RoutedUICommand PageSettings
        {
            get { return SOLRITOCommands.pageSettings; }
        }

        /// <summary>
        /// 発注希望品リスト
        /// </summary>
        public static RoutedUICommand OrderList
        {
            get { return SOLRITOCommands.orderList; }
        }

        /// <summary>
        /// 施行取引単明細書
        /// </summary>
        public static RoutedUICommand TenderSpecification
        {
            get { return SOLRITOCommands.tenderSpecification; }
        }

        /// <summary>
        /// 更新チェック
        /// </summary>
        public static RoutedUICommand UpdateCheck
        {
            get { return SOLRITOCommands.updateCheck; }
        }

        /// <summary>
        /// 加入者申込・兼工事請負契約書PDF明細書EXCEL
        /// </summary>
        public static SIAViewPDFExcelFormsCommand SIAViewPDFExcelForms
        {
            // Typed as the custom command class, so callers can reach its members without a cast.
            get { return SOLRITOCommands.siaViewPDFExcelForms; }
        }

        /// <summary>
        /// オプション
        /// </summary>
        public static RoutedUICommand Options
        {
            get { return SOLRITOCommands.options; }
        }

        /// <summary>
        /// 部品表帳票印刷・PDF
        /// </summary>
        public static RoutedUICommand PrintExport
        {
            get { return SOLRITOCommands.printExport; }
        }

        /// <summary>
        /// 部品表帳票CAD
        /// </summary>
        public static RoutedUICommand CADExport
        {
            get { return SOLRITOCommands.cadExport; }
        }

        /// <summary>
        /// No backing field: the static constructor writes this property directly, and later code
        /// cannot change it.
        /// </summary>
        public static RoutedUICommand RefreshAllPositions { get; }
    }
}
