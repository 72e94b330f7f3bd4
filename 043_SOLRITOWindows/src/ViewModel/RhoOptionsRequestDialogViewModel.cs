using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The choice the calculation asks for when the reinforcement ratio does not suffice: the
    /// enabled options of the request, the chosen one becomes its answer.
    /// </summary>
    public class RhoOptionsRequestDialogViewModel
    {
        public IOptionsRequest OptionsRequest { get; set; }

        public IEnumerable<IRequestOption> Options => OptionsRequest?.Options.Where(option => option.Enabled);

        public IRequestOption SelectedOption
        {
            get { return OptionsRequest?.Answer; }
            set { OptionsRequest.Answer = value; }
        }
    }
}
