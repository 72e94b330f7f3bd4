using System;
using System.Windows.Input;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// Befehlsklasse um eine Aktion auf die X-Seite durchzuführen 
    /// </summary>
    class ActionCommand : ICommand
    {
        #region Fields

        protected Predicate<object> m_canExecuteCallback;
        protected Action<object> m_executeCallback;

        #endregion

        #region Konstruktoren

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="ActionCommand"/> Klasse. Verwendet diesen, falls eine Vorbedingung geprüft werden muss.
        /// </summary>
        /// <param name="canExecuteCallback">Gibt an, ob die Methode ausgeführt werden kann.</param>
        /// <param name="executeCallback">Die Methode, die ausgeführt werden soll.</param>
        public ActionCommand(Predicate<object> canExecuteCallback, Action<object> executeCallback)
            : this(executeCallback)
        {
            this.m_canExecuteCallback = canExecuteCallback;
        }

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="ActionCommand"/> Klasse. Verwendet diesen, falls keine Vorbedingung geprüft werden muss.
        /// </summary>
        /// <param name="executeCallback">Die auszuführende Methode.</param>
        public ActionCommand(Action<object> executeCallback)
        {
            this.m_executeCallback = executeCallback;
        }

        #endregion

        #region ICommand Members

        /// <summary>
        /// Tritt auf, wenn sich Änderungen ergeben, die sich darauf auswirken, ob der Befehl ausgeführt werden soll.
        /// </summary>
        event EventHandler ICommand.CanExecuteChanged
        {
            // CanExecuteChanged is routed to CommandManager.RequerySuggested, so WPF re-queries
            // CanExecute on its own schedule instead of this command raising the event.
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        /// <summary>
        /// Bestimmt die Methode, ob der Befehl in seinem aktuellen Zustand ausgeführt werden kann.
        /// </summary>
        /// <param name="parameter">Wird von der Methode als Parameter zum Überprüfen des Befehls angegeben.</param>
        /// <returns></returns>
        public bool CanExecute(object parameter)
        {
            // Without a predicate the command can run exactly when an execute callback exists;
            // with a predicate, the predicate alone decides.
            return this.m_canExecuteCallback == null ? m_executeCallback != null : this.m_canExecuteCallback(parameter);
        }

        /// <summary>
        /// Definiert die Methode, die aufgerufen werden muss, wenn der Befehl aufgerufen wird.
        /// </summary>
        /// <param name="parameter">Wird von der Methode als Parameterzum Definieren des Befehls angegeben.</param>
        public void Execute(object parameter)
        {
            // A null callback makes Execute a no-op instead of throwing.
            if (this.m_executeCallback != null)
                this.m_executeCallback(parameter);
        }

        #endregion
    }
}
