using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// Makes an option from the stored reference of the same name; a value kept as text is read
    /// back through the type's converter. An unknown name gives an option of default(T).
    /// </summary>
    internal class OptionFactory
    {
        public IOption<T> create<T>(Dictionary<string, IOptionReference> options, string name)
        {
            var option = new Option<T>();
            if (options != null && options.TryGetValue(name, out var reference)) {
                option.DefaultValue = convert<T>(reference.DefaultValue);
                option.Value = convert<T>(reference.Value);
            }
            return option;
        }

        private static T convert<T>(object value)
        {
            if (value is T t) return t;
            if (value == null) return default(T);
            return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(value);
        }
    }
}
