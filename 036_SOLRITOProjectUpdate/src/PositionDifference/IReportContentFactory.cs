/*
 * Contract for appending one report section that compares an old and a new HDB position.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using System.Windows.Documents;

    internal interface IReportContentFactory
    {
        void AddContent(FlowDocument document, HDBPosition oldPosition, HDBPosition newPosition);
    }
}
