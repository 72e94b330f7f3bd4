/*
 * Chooses the view model exposed as Active from Position.Common.DesignCode and holds a
 * LoadIncreaseSelectorViewModel alongside it. selectActive runs in the constructor and again when
 * the model, design code or unit case changes. For the two SIA 262:2013 codes it fetches the
 * matching calc option from the static load. It then hands that option to a reused or newly
 * created SIA2622013LoadOptionViewModel; for any other code it clears Active. Changing Active
 * detaches the outgoing view model and attaches the incoming one.
 */
#region Using Directives

using System.ComponentModel;

using SOLRITO.Project;

#endregion

namespace SOLRITO.ViewModel
{
    public class OptionSelectorViewModel : ViewModelBase
    {
        #region private fields

        private ViewModelBase m_active;
        private LoadIncreaseSelectorViewModel m_loadIncreaseSelector;

        #endregion

        #region public constructors

        public OptionSelectorViewModel() : base()
        {
            LoadIncreaseSelector = new LoadIncreaseSelectorViewModel();
            selectActive();
        }

        #endregion

        #region public properties

        public ViewModelBase Active
        {
            get { return m_active; }
            // The order is: the old value is detached, the field is replaced, the new value is
            // detached and then attached, and finally PropertyChanged is raised. Assigning the
            // current value does nothing.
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

                    OnPropertyChanged(nameof(Active));
                }
            }
        }

        public LoadIncreaseSelectorViewModel LoadIncreaseSelector
        {
            get { return m_loadIncreaseSelector; }

            protected set
            {
                if (value != m_loadIncreaseSelector)
                {
                    m_loadIncreaseSelector = value;
                    OnPropertyChanged(nameof(LoadIncreaseSelector));
                }
            }
        }

        #endregion

        #region ViewModelBase methods

        /// <summary>
        /// Other names are ignored, so changes elsewhere in the model do not reselect or replace
        /// Active.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                case "Common.UnitCase":
                    selectActive();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Forwards the language refresh to both child view models, skipping whichever is null.
        /// </summary>
        public override void RefreshLanguage()
        {
            base.RefreshLanguage();

            if (Active != null)
                Active.RefreshLanguage();

            if (LoadIncreaseSelector != null)
                LoadIncreaseSelector.RefreshLanguage();
        }

        #endregion

        #region private methods

        protected void selectActive()
        {
            switch (Position.Common.DesignCode)
            {
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    {
                        var calcOption = getCalcOptions<SIA2622013CalcOption>();

                        // If the static load holds no option of this type, Active is left as it
                        // was, unlike the default branch, which clears it.
                        if (calcOption != null)
                        {
                            select<SIA2622013LoadOptionViewModel>().CalcOptions = calcOption;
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
        /// Reuses Active only when its runtime type is exactly T, so its state survives a reselect;
        /// a subclass of T does not match. Otherwise a new T replaces it through the Active setter,
        /// which also handles detach and attach.
        /// </summary>
        protected T select<T>() where T : ViewModelBase, new()
        {
            if (m_active == null || typeof(T) != Active.GetType())
            {
                var tmp = new T();
                Active = tmp;
                return tmp;
            }

            return (T)Active;
        }

        private T getCalcOptions<T>() where T : ICalcOption
        {
            // Returns whatever the static load's option collection yields for T; selectActive
            // treats null as "no option available".
            return Position.Loads.StaticLoad.CalcOptions.GetCalcOption<T>();
        }

        #endregion
    }
}
