/*
 * Adds a paragraph to the report only when a position's status changed between the old and the new
 * calculation. The paragraph names the position and shows both statuses as colored text.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using SOLRITO.Project.Update.Properties;
    using SellaVia.Data;
    using System.Windows.Documents;
    using System.Windows.Media;

    internal sealed class ReportPositionStatusFactory : IReportContentFactory
    {
        public ReportPositionStatusFactory()
        {
        }

        public void AddContent(FlowDocument document, HDBPosition oldPosition, HDBPosition newPosition)
        {
            if (oldPosition.Status != newPosition.Status)
            {
                Paragraph paragraph = new Paragraph();
                // The resource text is a format string that receives the position name. Trimming
                // it and adding single spaces keeps the four inlines separated by exactly one
                // space.
                paragraph.Inlines.Add(string.Format(Resources.TheStatusOfPosition.Trim() + " ", oldPosition.Name)); 
                paragraph.Inlines.Add(this.GetStatus(oldPosition.Status));
                paragraph.Inlines.Add(" " + Resources.To.Trim().ToString() + " ");
                paragraph.Inlines.Add(this.GetStatus(newPosition.Status));
                document.Blocks.Add(paragraph);
            }
        }

        /// <summary>
        /// Not calculated is blue, overworked is red and calculated is green; any other status
        /// yields an empty black run.
        /// </summary>
        private Inline GetStatus(PositionStatus status)
        {
            string text = string.Empty;
            Brush color = Brushes.Black;
            switch (status)
            {
                case PositionStatus.NotCalculated:
                    text = Resources.NotCalculated;
                    color = Brushes.Blue;
                    break;
                case PositionStatus.Overworked:
                    text = Resources.Overworked;
                    color = Brushes.Red;
                    break;
                case PositionStatus.Calculated:
                    text = Resources.Calculated;
                    color = Brushes.Green;
                    break;
            }

            return new Run() { Foreground = color, Text = text };
        }
    }
}
