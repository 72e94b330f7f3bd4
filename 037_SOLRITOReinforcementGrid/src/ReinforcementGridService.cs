/*
 * Keeps the reinforcement grid options and the latest computed results, and recomputes the results
 * through a calculation manager whenever the options or a watched model property change.
 * OnApplicationServiceLoadFinished must run before the dialog or ModelPropertyChanged is used,
 * because it sets viewController and creates _calculationManager. Until then both are null. The
 * options dialog edits a clone, and the clone replaces the live options only when it is confirmed
 * and its serialized hash differs. Results come back through the manager's Calculated event and
 * are announced as a PropertyChanged notification, alongside two visibility flags that are
 * persisted to settings.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using SOLRITO.ReinforcementGrid;
using System.Windows.Interop;
using System.Windows;
using SellaVia;

namespace SOLRITO.ReinforcementGrid
{
    [Service]
    public class ReinforcementGridService : IReinforcementGridService, IView
    {
        /// <summary>
        /// Null until OnApplicationServiceLoadFinished. Its Model is cast to HDBPosition both to
        /// read and to store the options.
        /// </summary>
        private IViewController viewController;
        /// <summary>
        /// Kept between calls so the same window is reused while its handle is still alive. Dispose
        /// only drops this reference.
        /// </summary>
        private ReinforcementOptions _reinforcementOptionsDialog;
        public event PropertyChangedEventHandler PropertyChanged;


        /// <summary>
        /// 钢筋网格参数信息
        /// </summary>
        private IReinforcementGridOptions _reinforcementGridOptions;
        /// <summary>
        /// 钢筋网格计算结果
        /// </summary>
        private IReinforcementGridResults _reinforcementGridResults;


        /// <summary>
        /// 钢筋网格计算管理器
        /// </summary>
        private ReinforcementCalculationManager _calculationManager;

        /// <summary>
        /// Start values come from settings, with defaults of false for 2D and true for 3D. The
        /// setters write them back.
        /// </summary>
        private bool reinforcement2DVisble = Setting.GetValue<bool>("GraphicOptions", "ReinforcementGridVisibility", false);
        private bool reinforcement3DVisble = Setting.GetValue<bool>("GraphicOptions", "ReinforcementGrid3DVisibility", true);

        public ReinforcementGridService()
        {
            // Defaults of 30 for NomCx and NomCy. These stay in use until an "IModel" change loads
            // the model's options or a confirmed dialog replaces them.
            _reinforcementGridOptions = new ReinforcementGridOptions()
            {
                NomCx = 30,
                NomCy = 30
            };
            _reinforcementGridResults = new ReinforcementGridResults();
        }

        /// <summary>
        /// A WPF window has no handle before it is first shown and none after it closes. Both cases
        /// count here as disposed, so a closed dialog, which cannot be shown again, gets recreated.
        /// </summary>
        private static bool IsDisposed(Window window)
        {
            var helper = new WindowInteropHelper(window);
            return helper.Handle == IntPtr.Zero;
        }
        /// <summary>
        /// The handler is subscribed before the first CalculateResults so that result is not
        /// missed. Only at design time is there an immediate calculation; otherwise the first one
        /// waits for an "IModel" change or an edited dialog.
        /// </summary>
        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            viewController = sender.GetService<IViewController>();
            viewController.Attach(this);
            _calculationManager = new ReinforcementCalculationManager(viewController);
            _calculationManager.Calculated += _calculationManager_Calculated;
            if (sender.CurrentRuntime == ApplicationRuntime.DesignTime)
                _calculationManager.CalculateResults(_reinforcementGridOptions);
        }
        public string Name
        {
            get { return GetType().FullName; }
        }
        public void Dispose()
        {
            _reinforcementOptionsDialog = null;
        }

        #region 可视性与通知


        public event IReinforcementGridService.TransparencyValueChangedEventHandler TransparencyValueChanged;

        /// <summary>
        /// 钢筋网格图形是否可见
        /// </summary>
        public bool Reinforcement2DVisble
        {
            get { return reinforcement2DVisble; }
            set
            {
                if (reinforcement2DVisble != value)
                {
                    reinforcement2DVisble = value;
                    // Stored as the string "True" or "False". Setting the same value again neither
                    // writes nor notifies.
                    Setting.SetValue("GraphicOptions", "ReinforcementGridVisibility", value.ToString());
                    firePropertyChanged("Reinforcement2DVisble");
                }
            }
        }
        /// <summary>
        /// 钢筋修改图形是否可见
        /// </summary>
        public bool Reinforcement3DVisble
        {
            get { return reinforcement3DVisble; }
            set
            {
                if (reinforcement3DVisble != value)
                {
                    reinforcement3DVisble = value;
                    Setting.SetValue("GraphicOptions", "ReinforcementGrid3DVisibility", value.ToString());
                    firePropertyChanged("Reinforcement3DVisble");
                }
            }
        }


        /// <summary>
        /// Passes alpha on to subscribers unchanged, with no range check.
        /// </summary>
        public void OnTransparencyValueChanged(int alpha)
        {
            TransparencyValueChanged?.Invoke(this, alpha);
        }

        #endregion



        #region IReinforcementGridService

        /// <summary>
        /// An explicit implementation, so the options can only be read through the interface.
        /// </summary>
        IReinforcementGridOptions IReinforcementGridService.ReinforcementGridOptions
        {
            get { return _reinforcementGridOptions; }
        }
        public IReinforcementGridResults ReinforcementGridResults
        {
            get { return _reinforcementGridResults; }
        }



        /// <summary>
        ///     打开打开钢筋网格选项设置对话框。
        /// </summary>
        public void ShowReinforcementGridOptionsDialog()
        {
            //如果对话框为空或者已经被关闭
            if (_reinforcementOptionsDialog == null || IsDisposed(_reinforcementOptionsDialog))
                _reinforcementOptionsDialog = new ReinforcementOptions();

            //克隆当前钢筋网格选项
            IReinforcementGridOptions cloneOptions = ((ICloneable)_reinforcementGridOptions).Clone() as IReinforcementGridOptions;

            //将克隆拷贝给钢筋网格选项设置对话框，使得可以修改。
            ((ReinforcementOptionsViewModel)_reinforcementOptionsDialog.DataContext).CurrentOptions = cloneOptions;

            //计算克隆对象的哈希值
            string hash1 = GetMD5Hash(cloneOptions);

            //如果点下设置确认对话框，且新配置与旧配置不同的情况下，
            //重新计算结果，获取新的钢筋网格
            if (_reinforcementOptionsDialog.ShowDialog().Value && !hash1.Equals(GetMD5Hash(cloneOptions)))
            {
                // Reached only after Apply and a changed hash. On cancel or no change, the live
                // options are untouched because the dialog edited a copy. The same object is
                // stored in the model so that a later "IModel" reload gets it back.
                _reinforcementGridOptions = cloneOptions;
                (((IController)viewController).Model as HDBPosition).ReinforcementGridOptions = cloneOptions;
                // Results are not returned here. They arrive through
                // _calculationManager_Calculated.
                _calculationManager.CalculateResults(_reinforcementGridOptions);
            }
        }

        /// <summary>
        /// Serializes the whole object graph with BinaryFormatter and hashes the bytes, giving
        /// hyphenated hex pairs such as "3F-A0-…". Equal strings mean byte-identical
        /// serializations. Every type in the graph must be serializable, or Serialize throws.
        /// </summary>
        private string GetMD5Hash(object source)
        {
            MemoryStream memoryStream = new MemoryStream();
            BinaryFormatter bf = new BinaryFormatter();
            bf.Serialize(memoryStream, source);
            byte[] buffer = memoryStream.ToArray();
            var code = new MD5CryptoServiceProvider();
            return BitConverter.ToString(code.ComputeHash(buffer));
        }
        protected void firePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Until the first calculation, the results are the empty instance from the constructor.
        /// Afterwards the manager's Results object replaces them, and the notification lets bound
        /// views redraw.
        /// </summary>
        private void _calculationManager_Calculated(object sender, EventArgs e)
        {
            _reinforcementGridResults = _calculationManager.Results;

            firePropertyChanged("ReinforcementGridResults");
        }

        #endregion
        #region IView
        /// <summary>
        /// An "IModel" change means the model was swapped, so its own options become current before
        /// recomputing. The listed slab and column names recompute with the current options, as
        /// does any name beginning with "Opening". For example, "Opening.x" recomputes, while an
        /// empty name or any other name is ignored.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    _reinforcementGridOptions = (((IController)viewController).Model as HDBPosition).ReinforcementGridOptions;
                    _calculationManager.CalculateResults(_reinforcementGridOptions);
                    break;
                //二次构造-1，如果模型属性在这里变化，那么重新计算钢筋网格结果
                case "Slab.h":
                case "Common.UnitCase":
                case "Column.IsEdgeUp":
                case "Column.IsEdgeRight":
                case "Column.IsEdgeLeft":
                case "Column.IsEdgeDown":
                case "Column.b":
                case "Column.a":
                case "Column.c":
                case "Column.e":
                case "Slab.DmY":
                case "Slab.dm":
                case "Slab.co":
                case "Slab.cu":
                case "Slab.SlabType":
                case "Slab.SingleFoundationLX":
                case "Slab.SingleFoundationLY":
                    _calculationManager.CalculateResults(_reinforcementGridOptions);
                    break;
                //二次构造-2
                //如果模型属性以Opening开头，则重新计算钢筋网格.
                default:
                    if (e.PropertyName.StartsWith("Opening"))
                        _calculationManager.CalculateResults(_reinforcementGridOptions);
                    break;
            }

        }
        #endregion




    }
}
