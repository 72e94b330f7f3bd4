/*
 * Chooses which load-increase view model is shown, based on the design code and on the inner
 * perimeter option of the SIA 262:2013 calculation options. The choice is made at construction and
 * again whenever the position reports a change of model, design code, unit case, or any property
 * whose name contains InnerOptions. Only SIA 262:2013 design codes have a load-increase view:
 * shear heads get a Ke input model, rows get a spread model, and any other option leaves none. The
 * active child is detached and attached as it is swapped, and it receives language refreshes.
 */
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SOLRITO.Project;
using System.ComponentModel;
using System.Windows;

namespace SOLRITO.ViewModel
{
    public class LoadIncreaseSelectorViewModel : ViewModelBase
    {
        #region Members
        private ViewModelBase m_active;
        #endregion

        #region Constructor
        public LoadIncreaseSelectorViewModel()
            : base()
        {
            selectActive();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Swapping detaches the outgoing view model, then calls detach and attach on the incoming
        /// one before announcing Active.
        /// </summary>
        public ViewModelBase Active
        {
            get
            {
                return m_active;
            }

            set
            {
                if (value != m_active)
                {
                    if (m_active != null)
                    {
                        m_active.detach();
                    }

                    m_active = value;

                    if (m_active != null)
                    {
                        m_active.detach();
                        m_active.attach();
                    }

                    OnPropertyChanged("Active");
                }
            }
        }
        #endregion

        #region Overrides

        /// <summary>
        /// Any property name containing "InnerOptions" also re-selects, so a change of the inner
        /// perimeter choice replaces the child.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                case "Common.UnitCase":
                    {
                        selectActive();
                        break;
                    }

                default:
                    {
                        if (e.PropertyName.Contains("InnerOptions"))
                        {
                            selectActive();
                        }
                        break;
                    }
            }
        }

        #region Language
        public override void RefreshLanguage()
        {
            base.RefreshLanguage();
            OnPropertyChanged(string.Empty);

            if (Active != null)
            {
                Active.RefreshLanguage();
            }
        }
        #endregion

        #endregion

        #region Functions
        /// <summary>
        /// When no calculation option of the SIA type exists, Active keeps its current value.
        /// </summary>
        protected void selectActive()
        {
            switch (Position.Common.DesignCode)
            {
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    {
                        SIA2622013CalcOption calcOptions = getCalcOptions<SIA2622013CalcOption>();

                        if (calcOptions != null)
                        {
                            if (calcOptions.InnerOptions == SIA2622013CalcOption.InnerPerimeterOptions.Shearheads)
                            {
                                LoadIncreaseKeInputViewModel viewmodel = select(new LoadIncreaseKeInputViewModel()
                                {
                                    CalcOptions = calcOptions,
                                    LoadIncrease = getService<ILoadIncreaseService>().LoadIncreaseProvider as ILoadIncreaseSIA2622013
                                });
                                // Assigned again because select returns the existing child when it
                                // already has the wanted type and drops the new instance. Without
                                // this, the existing child would keep its old options and
                                // provider.
                                viewmodel.CalcOptions = calcOptions;
                                viewmodel.LoadIncrease = getService<ILoadIncreaseService>().LoadIncreaseProvider as ILoadIncreaseSIA2622013;
                            }
                            else if (calcOptions.InnerOptions == SIA2622013CalcOption.InnerPerimeterOptions.Rows)
                            {
                                LoadIncreaseSIA262withSpreadViewModel viewmodel = select(new LoadIncreaseSIA262withSpreadViewModel()
                                {
                                    CalcOptions = calcOptions,
                                    LoadIncrease = getService<ILoadIncreaseService>().LoadIncreaseProvider as ILoadIncreaseWithSpreadSIA262
                                });
                                viewmodel.CalcOptions = calcOptions;
                                viewmodel.LoadIncrease = getService<ILoadIncreaseService>().LoadIncreaseProvider as ILoadIncreaseWithSpreadSIA262;
                            }
                            else
                            {
                                Active = null;
                            }
                        }
                        break;
                    }
                default:
                    {
                        Active = null;
                        break;
                    }
            }
        }
        /// <summary>
        /// Reuses the current child when it is already a T and replaces it otherwise. For example,
        /// with a spread model active and shear heads chosen, the new Ke model becomes Active. The
        /// return value is the active child cast to T.
        /// </summary>
        protected T select<T>(T instance) where T : ViewModelBase
        {
            if (m_active == null || !(Active is T))
            {
                Active = instance;
            }

            return Active as T;
        }
        /// <summary>
        /// Looks up the option of type T in the position's static-load calculation options; the
        /// caller treats null as none.
        /// </summary>
        private T getCalcOptions<T>() where T : ICalcOption
        {
            return Position.Loads.StaticLoad.CalcOptions.GetCalcOption<T>();
        }
        #endregion
    }
}
