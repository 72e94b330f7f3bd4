using System.Globalization;
using System.Threading;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the registration window. The registration itself stores nothing here; the
    /// window can only change the language, which Undo takes back.
    /// </summary>
    public class RegistrationViewModel : ViewModelBase
    {
        private readonly CultureInfo m_culture = Thread.CurrentThread.CurrentCulture;
        private readonly CultureInfo m_uiCulture = Thread.CurrentThread.CurrentUICulture;

        public RegistrationViewModel()
            : base(false, false, false, false)
        {
        }

        public void Undo()
        {
            Thread.CurrentThread.CurrentCulture = m_culture;
            Thread.CurrentThread.CurrentUICulture = m_uiCulture;
        }
    }
}
