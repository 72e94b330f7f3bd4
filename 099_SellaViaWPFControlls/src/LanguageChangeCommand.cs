using System;
using System.Globalization;
using System.Threading;
using System.Windows.Input;

namespace SellaVia.WPF.Controlls
{
    /// <summary>A language change from oldCulture to newCulture.</summary>
    public delegate void LanguageChangeEventHandler(object sender, CultureInfo newCulture, CultureInfo oldCulture);

    /// <summary>The command that switches the program's language; Executed follows each switch.</summary>
    public interface ILanguageChangeCommand : ICommand
    {
        event LanguageChangeEventHandler Executed;
    }

    /// <summary>
    /// Switches the language of the program to the culture passed as parameter: texts and number
    /// formats of the UI thread. Afterwards it raises Executed and then CanExecuteChanged, on which
    /// the pages show their texts anew.
    /// </summary>
    public class LanguageChangeCommand : ILanguageChangeCommand
    {
        public event EventHandler CanExecuteChanged;

        public event LanguageChangeEventHandler Executed;

        /// <summary>The language the program shows now.</summary>
        public CultureInfo CurrentCulture
        {
            get { return Thread.CurrentThread.CurrentUICulture; }
        }

        public bool CanExecute(object parameter)
        {
            return parameter is CultureInfo;
        }

        public void Execute(object parameter)
        {
            var newCulture = parameter as CultureInfo;
            if (newCulture == null)
                return;
            CultureInfo oldCulture = CurrentCulture;
            Thread.CurrentThread.CurrentCulture = newCulture;
            Thread.CurrentThread.CurrentUICulture = newCulture;
            Executed?.Invoke(this, newCulture, oldCulture);
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
