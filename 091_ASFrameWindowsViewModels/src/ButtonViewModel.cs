/*
 * Holds a button's caption and command. A setter raises PropertyChanged only when it gets a
 * different value, reusing one cached argument object per property.
 */
using System.ComponentModel;
using System.Windows.Input;
using ASFrame.WPF.Controls;

namespace ASFrame.Windows.ViewModels
{
    /// <summary>
    /// Caption and command of a button.
    /// </summary>
    public class ButtonViewModel : AbstractViewModel
    {
        private static readonly PropertyChangedEventArgs s_contentArgs = new PropertyChangedEventArgs(nameof(Content));
        private static readonly PropertyChangedEventArgs s_commandArgs = new PropertyChangedEventArgs(nameof(Command));

        private object m_content;
        private ICommand m_command;

        public object Content
        {
            get { return m_content; }
            set
            {
                // object.Equals compares by value and handles null, so setting an equal string
                // again raises nothing.
                if (!Equals(m_content, value))
                {
                    m_content = value;
                    firePropertyChangedEvent(s_contentArgs);
                }
            }
        }

        public ICommand Command
        {
            get { return m_command; }
            set
            {
                // Commands compare by reference, so a new command instance always notifies.
                if (!ReferenceEquals(m_command, value))
                {
                    m_command = value;
                    firePropertyChangedEvent(s_commandArgs);
                }
            }
        }
    }
}
