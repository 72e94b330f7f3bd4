namespace SOLRITO.ViewModel
{
    using System.Globalization;
    using System.Threading;

    /// <summary>
    /// The view model of the registration window. The registration control in it may switch the
    /// language; a window closed without a confirmed start takes that back (Undo).
    /// </summary>
    public class RegistrationViewModel : ViewModelBase
    {
        private readonly CultureInfo m_culture = Thread.CurrentThread.CurrentCulture;
        private readonly CultureInfo m_uiCulture = Thread.CurrentThread.CurrentUICulture;

        public RegistrationViewModel()
            : base(false, false, false, false)
        {
        }

        /// <summary>The language returns to the one the window was opened in.</summary>
        public void Undo()
        {
            Thread.CurrentThread.CurrentCulture = m_culture;
            Thread.CurrentThread.CurrentUICulture = m_uiCulture;
        }
    }
}
