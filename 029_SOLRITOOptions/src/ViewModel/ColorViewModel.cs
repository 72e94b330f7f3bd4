using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using SOLRITO.Options.Services;

namespace SOLRITO.Options.ViewModel
{
    /// <summary>
    /// The colour page of the options dialog; it keeps the options service whose colours it shows
    /// and the PLUS service that decides whether the FDB II colour is offered. The page that binds
    /// to it is not part of the program's files, so it offers no further member.
    /// </summary>
    internal class ColorViewModel : AbstractViewModel
    {
        private readonly OptionsService m_optionsService;
        private readonly IPlusService m_plusService;

        public ColorViewModel(OptionsService optionsService, IPlusService plusService)
        {
            m_optionsService = optionsService;
            m_plusService = plusService;
        }
    }
}
