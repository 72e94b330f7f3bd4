/*
 * Holds a check box's caption of type T and its checked state. It notifies only on real changes,
 * through argument objects cached in static fields.
 */
using System.Collections.Generic;
using System.ComponentModel;
using ASFrame.WPF.Controls;

namespace ASFrame.Windows.ViewModels
{
    /// <summary>
    /// Caption and checked state of a check box.
    /// </summary>
    public class CheckBoxViewModel<T> : AbstractViewModel
    {
        /// <summary>
        /// Static fields exist once per constructed type, e.g. once for
        /// CheckBoxViewModel&lt;string&gt;.
        /// </summary>
        private static readonly PropertyChangedEventArgs s_contentArgs = new PropertyChangedEventArgs(nameof(Content));
        private static readonly PropertyChangedEventArgs s_isCheckedArgs = new PropertyChangedEventArgs(nameof(IsChecked));

        private T m_content;
        private bool m_isChecked;

        public T Content
        {
            get { return m_content; }
            set
            {
                // The default comparer uses IEquatable<T> where T implements it and handles null,
                // without boxing value types.
                if (!EqualityComparer<T>.Default.Equals(m_content, value))
                {
                    m_content = value;
                    firePropertyChangedEvent(s_contentArgs);
                }
            }
        }

        public bool IsChecked
        {
            get { return m_isChecked; }
            set
            {
                if (m_isChecked != value)
                {
                    m_isChecked = value;
                    firePropertyChangedEvent(s_isCheckedArgs);
                }
            }
        }
    }
}
