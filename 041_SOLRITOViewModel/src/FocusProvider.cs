using System.Windows.Input;
using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The focus commands of a panel: an input field that gets or loses the focus passes the
    /// property path of its value, which the focus service then marks (e.g. in the graphic).
    /// </summary>
    public class FocusProvider : IFocusableCommandProvider
    {
        private readonly IFocusService m_focusService;

        public FocusProvider(IFocusService focusService)
        {
            m_focusService = focusService;
            GotFocusCommand = new ActionCommand(p => { if (p != null) executeGotFocus(p.ToString()); });
            LostFocusCommand = new ActionCommand(p => { if (p != null) executeLostFocus(p.ToString()); });
        }

        public ICommand GotFocusCommand { get; }

        public ICommand LostFocusCommand { get; }

        protected virtual void executeGotFocus(string parameter)
        {
            m_focusService?.Focus(null, parameter);
        }

        protected virtual void executeLostFocus(string parameter)
        {
            m_focusService?.UnFocus(null, parameter);
        }
    }
}
