using System;
using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Extended;

namespace SOLRITO.Options.Services
{
    /// <summary>
    /// A node of options: a change inside one of its options is passed on as
    /// "&lt;option name&gt;.&lt;inner name&gt;", e.g. "LimitZoneC1_0d.Value"; SetDefault resets every option.
    /// The options are kept by name, so a node whose values are WPF types (the 3D colours) is
    /// only loaded when it is made.
    /// </summary>
    public abstract class OptionGroup : IOption
    {
        private readonly Dictionary<string, IOption> m_options = new Dictionary<string, IOption>();

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// A node has no single value.
        /// </summary>
        object IOption.Value => throw new NotSupportedException();

        public void SetDefault()
        {
            foreach (var option in m_options.Values) option.SetDefault();
        }

        protected void Create<T>(string name, T defaultValue)
        {
            m_options[name] = Attach(name, new Option<T> { DefaultValue = defaultValue, Value = defaultValue });
        }

        protected IOption<T> Get<T>(string name)
        {
            return (IOption<T>)m_options[name];
        }

        protected TOption Attach<TOption>(string name, TOption option) where TOption : INotifyPropertyChanged
        {
            option.PropertyChanged += (sender, e) => OnPropertyChanged(name + "." + e.PropertyName);
            return option;
        }

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
