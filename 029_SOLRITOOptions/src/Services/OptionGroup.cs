using System;
using System.Collections.Generic;
using System.ComponentModel;
using SellaVia;
using SOLRITO.Contracts;
using SOLRITO.Extended;

namespace SOLRITO.Options.Services
{
    /// <summary>
    /// A node of options: a change inside one of its options is passed on as
    /// "&lt;option name&gt;.&lt;inner name&gt;", e.g. "LimitZoneC1_0d.Value"; SetDefault resets every option.
    /// The options are kept by name, so a node whose values are WPF types (the 3D colours) is
    /// only loaded when it is made. Each option is kept in the program's settings under the node's
    /// section and its name: it starts with the kept value, and a change is kept there.
    /// </summary>
    public abstract class OptionGroup : IOption
    {
        private readonly Dictionary<string, IOption> m_options = new Dictionary<string, IOption>();
        private readonly string m_section;

        protected OptionGroup(string section)
        {
            m_section = section;
        }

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
            TypeConverter converter = TypeDescriptor.GetConverter(typeof(T));
            string kept = Setting.GetValue<string>(m_section, name, null);
            var option = new Option<T> { DefaultValue = defaultValue, Value = kept == null ? defaultValue : (T)converter.ConvertFromInvariantString(kept) };
            option.PropertyChanged += (sender, e) => Setting.SetValue(m_section, name, converter.ConvertToInvariantString(option.Value));
            m_options[name] = Attach(name, option);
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
