using SOLRITO.Contracts;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    /// <summary>
    /// Writes the results of the calculated position, in the form its design code asks for, into
    /// the document of the info area.
    /// </summary>
    internal interface ISpecificResults : IRefresh
    {
    }
}
