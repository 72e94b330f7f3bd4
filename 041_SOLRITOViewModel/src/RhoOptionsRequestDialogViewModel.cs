namespace SOLRITO.ViewModel
{
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using SOLRITO.Contracts;

    /// <summary>
    /// The choice the calculation asks for when the reinforcement ratio does not suffice
    /// (RhoOptionsRequestDialog): the enabled options of the request; the chosen one becomes its
    /// answer. The dialog makes this view model before the request is set, so a new request tells
    /// the bindings.
    /// </summary>
    public class RhoOptionsRequestDialogViewModel : INotifyPropertyChanged
    {
        private IOptionsRequest m_optionsRequest;

        public event PropertyChangedEventHandler PropertyChanged;

        public IOptionsRequest OptionsRequest
        {
            get { return m_optionsRequest; }
            set
            {
                m_optionsRequest = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(string.Empty));
            }
        }

        public IEnumerable<IRequestOption> Options
        {
            get { return m_optionsRequest?.Options.Where(option => option.Enabled).ToList(); }
        }

        public IRequestOption SelectedOption
        {
            get { return m_optionsRequest?.Answer; }
            set { m_optionsRequest.Answer = value; }
        }
    }
}
