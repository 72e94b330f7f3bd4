/*
 * Generic base for load-increase view models that pair a calculation option with a load-increase
 * provider. The view is visible only while both are set. Each setter re-evaluates a shared
 * SimpleCondition and then raises a blanket property change, so every binding re-reads. Property
 * changes on the provider are passed on to the view under the provider's property name with a
 * "_Value" suffix.
 */
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using SOLRITO.ViewModel.Conditions;

namespace SOLRITO.ViewModel
{
    public abstract class ALoadIncreaseViewModel<OptionType, LoadIncreaseType> : AVisibilityControlViewModel
        where OptionType : class, ICalcOption
        where LoadIncreaseType : class, ILoadIncreaseProvider
    {
        #region Members

        private LoadIncreaseType m_loadIncrease;
        private OptionType m_calcOptions;
        private string m_header = string.Empty;
        /// <summary>
        /// Passed to the base VisibilityCondition in the constructor, so later changes to its
        /// Condition in setVisible control the view's visibility.
        /// </summary>
        private SimpleCondition m_visibleCondition = new SimpleCondition();

        #endregion

        #region Constructors

        public ALoadIncreaseViewModel()
            : base()
        {
            VisibilityCondition = m_visibleCondition;
        }
        
        #endregion

        #region Properties

        public string Header
        {
            [DebuggerStepThrough]
            get
            {
                return m_header;
            }
            set
            {
                if (value != m_header)
                {
                    m_header = value;
                    OnPropertyChanged("Header");
                }
            }
        }

        public OptionType CalcOptions
        {
            get
            {
                return m_calcOptions;
            }
            set
            {
                if (value != m_calcOptions)
                {
                    m_calcOptions = value;

                    setVisible();

                    OnUpdate();
                }
            }
        }

        public LoadIncreaseType LoadIncrease
        {
            get
            {
                return m_loadIncrease;
            }
            set
            {
                if (value != m_loadIncrease)
                {
                    // Unsubscribing from the previous provider stops it from raising forwarded
                    // notifications here after it is replaced. A null value only clears the
                    // subscription.
                    if (m_loadIncrease != null)
                    {
                        m_loadIncrease.PropertyChanged -= new PropertyChangedEventHandler(OnLoadIncreaseChanged);
                    }

                    m_loadIncrease = value;

                    if (m_loadIncrease != null)
                    {
                        m_loadIncrease.PropertyChanged += new PropertyChangedEventHandler(OnLoadIncreaseChanged);
                    }

                    setVisible();

                    OnUpdate();
                }
            }
        }

        #endregion
        #region Language
        public override void RefreshLanguage()
        {
            base.RefreshLanguage();
            OnPropertyChanged(string.Empty);
        }
        #endregion
        #region Functions

        /// <summary>
        /// An empty property name tells WPF bindings that all properties may have changed, so any
        /// change of options or provider refreshes the whole view.
        /// </summary>
        protected override void OnUpdate()
        {
            OnPropertyChanged(string.Empty);
        }

        /// <summary>
        /// True only when both CalcOptions and LoadIncrease are non-null. It is virtual, so derived
        /// classes can change this rule.
        /// </summary>
        protected virtual void setVisible()
        {
            m_visibleCondition.Condition = CalcOptions != null
                && LoadIncrease != null;
        }
        
        /// <summary>
        /// Re-raises the provider's change under a derived name: a change of a provider property X
        /// is announced here as "X_Value", so wrapper properties in derived classes must use that
        /// name.
        /// </summary>
        protected virtual void OnLoadIncreaseChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(e.PropertyName + "_Value");
        }
        #endregion
    }
}
