/*
 * Holds the commands a 3D view uses for mouse, camera and work events, and raises a change
 * notification whenever one of them is replaced. It also supplies a helper that turns a typed
 * handler into the object-parameter callback a command invokes. A view model fills the properties,
 * for example through an object initializer, with commands built from ExecutionProxy, so each
 * handler receives only arguments of the type it expects.
 */
using ASFrame.Extensions;
using ASFrame.WPF.Controls;
using System;
using System.Windows;
using System.Windows.Input;

namespace SOLRITO.Windows.Controls.Graphic3D.ViewModel
{
    /// <summary>
    /// Creates no commands itself; every property is null until a consumer assigns it.
    /// </summary>
    public class CommandProvider : AbstractViewModel
    {
        #region fields

        /// <summary>
        /// Each event-args object is created once per type and reused for every notification of its
        /// property, so raising an event allocates none.
        /// </summary>
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_mouseMoveCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.MouseMoveCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_previewMouseDownCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.PreviewMouseDownCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_workCompletedCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.WorkCompletedCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_workFailedCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.WorkFailedCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_workCanceledCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.WorkCanceledCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_cameraMoveBeginCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.CameraMoveBeginCommand);
        private static readonly System.ComponentModel.PropertyChangedEventArgs m_cameraMoveEndCommandArgs = EventExtensions.CreatePropertyChangedArgs<CommandProvider>(o => o.CameraMoveEndCommand);
        private ICommand m_mouseMoveCommand;
        private ICommand m_previewMouseDownCommand;
        private ICommand m_workCompletedCommand;
        private ICommand m_workFailedCommand;
        private ICommand m_workCanceledCommand;
        private ICommand m_cameraMoveBeginCommand;
        private ICommand m_cameraMoveEndCommand;

        #endregion fields

        #region construction

        public CommandProvider()
        {
        }

        #endregion construction

        #region properties

        public ICommand MouseMoveCommand
        {
            get { return m_mouseMoveCommand; }
            set
            {
                // Compares by reference: assigning the same command instance raises nothing. Null
                // counts as a value, so clearing a command that was set raises one notification.
                if (m_mouseMoveCommand != value)
                {
                    m_mouseMoveCommand = value;
                    firePropertyChangedEvent(m_mouseMoveCommandArgs);
                }
            }
        }

        public ICommand PreviewMouseDownCommand
        {
            get { return m_previewMouseDownCommand; }
            set
            {
                if (m_previewMouseDownCommand != value)
                {
                    m_previewMouseDownCommand = value;
                    firePropertyChangedEvent(m_previewMouseDownCommandArgs);
                }
            }
        }

        public ICommand WorkCompletedCommand
        {
            get { return m_workCompletedCommand; }
            set
            {
                if (m_workCompletedCommand != value)
                {
                    m_workCompletedCommand = value;
                    firePropertyChangedEvent(m_workCompletedCommandArgs);
                }
            }
        }

        public ICommand WorkFailedCommand
        {
            get { return m_workFailedCommand; }
            set
            {
                if (m_workFailedCommand != value)
                {
                    m_workFailedCommand = value;
                    firePropertyChangedEvent(m_workFailedCommandArgs);
                }
            }
        }

        public ICommand WorkCanceledCommand
        {
            get { return m_workCanceledCommand; }
            set
            {
                if (m_workCanceledCommand != value)
                {
                    m_workCanceledCommand = value;
                    firePropertyChangedEvent(m_workCanceledCommandArgs);
                }
            }
        }

        public ICommand CameraMoveBeginCommand
        {
            get { return m_cameraMoveBeginCommand; }
            set
            {
                if (m_cameraMoveBeginCommand != value)
                {
                    m_cameraMoveBeginCommand = value;
                    firePropertyChangedEvent(m_cameraMoveBeginCommandArgs);
                }
            }
        }

        public ICommand CameraMoveEndCommand
        {
            get { return m_cameraMoveEndCommand; }
            set
            {
                if (m_cameraMoveEndCommand != value)
                {
                    m_cameraMoveEndCommand = value;
                    firePropertyChangedEvent(m_cameraMoveEndCommandArgs);
                }
            }
        }

        #endregion properties

        #region methods

        /// <summary>
        /// Returns true for any non-null argument; ExecutionProxy uses it as its first filter.
        /// </summary>
        public static bool NotNullCheck(object parameter)
        {
            return parameter != null;
        }

        /// <summary>
        /// Returns an object-parameter action that calls the callback only when the parameter is
        /// non-null and its runtime type is T or derives from T. Anything else is dropped silently,
        /// with no exception. For example, with T as MouseEventArgs, a MouseButtonEventArgs passes,
        /// while a KeyEventArgs or null is ignored.
        /// </summary>
        public static Action<object> ExecutionProxy<T>(Action<T> callback)
        {
            void Proxy(object parameter)
            {
                // The null test must run first, because GetType on null would throw.
                if (!NotNullCheck(parameter) || !typeof(T).IsAssignableFrom(parameter.GetType()))
                    return;

                // The cast cannot fail here, because the type test above has just passed.
                callback((T)parameter);
            }

            return Proxy;
        }

        #endregion methods
    }
}
