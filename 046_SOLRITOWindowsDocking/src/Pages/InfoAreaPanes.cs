using System.Windows.Controls;
using System.Windows.Data;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows.Pages.InfoArea
{
    /// <summary>
    /// The validation messages of the info area (043 InfoAreaPage, first tab) as a pane of its own.
    /// </summary>
    public class InfoAreaValidation : UserControl
    {
        public InfoAreaValidation()
        {
            Content = new ValidationListView();
        }
    }

    /// <summary>
    /// The results of the info area (043 InfoAreaPage, second tab) as a pane of its own: the result
    /// document of the info area's view model.
    /// </summary>
    public class InfoAreaResults : InputPageBase
    {
        public InfoAreaResults()
            : base(new InfoAreaViewModel())
        {
            var viewer = new FlowDocumentScrollViewer();
            viewer.SetBinding(FlowDocumentScrollViewer.DocumentProperty, new Binding("ResultFlowDocument"));
            Content = viewer;
            DoUpdate();
        }
    }
}
