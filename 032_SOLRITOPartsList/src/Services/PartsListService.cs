/*
 * Opens the parts-list wizard and, depending on the wizard's result, either exports to an Excel
 * file or shows a print preview. The application service it relies on is stored when
 * OnApplicationServiceLoadFinished is called, so that call has to come before Show or Print.
 */
using System.Collections.Generic;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.PartsList.Pages;
using Microsoft.Win32;

namespace SOLRITO.PartsList.Services
{
    [Service]
    internal class PartsListService : IPartsListManager
    {
        private IPartsLists partsListy;
        private IApplicationService applicationService;
        

        public PartsListService()
        {
            Positions = new List<IPosition>();
        }

        public string Name => GetType().Name;
        

        public IPartsLists PartsListy
        {
            get { return partsListy; }
            internal set { partsListy = value; }
        }
        /// <summary>
        /// Starts empty and is cleared again at each Show.
        /// </summary>
        public List<IPosition> Positions { get; private set; }

        public void Dispose()
        {
            // Doing nothing
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            applicationService = sender;
        }

        /// <summary>
        /// Print opens the same wizard as Show, with no parameter.
        /// </summary>
        public void Print()
        {
            Show(null);
        }

        public void Show(object parameter)
        {
            Positions.Clear();
            partsListy = null;
            var wizard = new PartsListWizard(parameter);
            if (wizard.ShowDialog() == true)
            {
                // Only the ExcelExport result exports; any other confirmed result goes to the
                // print preview.
                if (((ViewModel.PartsListWizardViewModel)wizard.DataContext).Result == SOLRITO.OrderList.EWizardResult.ExcelExport)
                {
                    var service = applicationService.GetService<IExportService>();
                    if (service != null)
                    {
                        // The exporter is looked up for this service. A missing export service or
                        // exporter, or a cancelled save dialog, ends without exporting.
                        var plExporter = service.GetExporter(this);
                        if (plExporter != null)
                        {
                            var sfd = new SaveFileDialog();
                            // Produces the filter "Excel file (*.xlsx)|*.xlsx", so only .xlsx
                            // files are listed.
                            sfd.Filter = string.Format("Excel file ({0})|{0}", "*.xlsx");
                            if (sfd.ShowDialog() == true)
                            {
                                var name = sfd.FileName;
                                plExporter.ExportTo(name);
                            }
                        }
                    }
                }
                else
                {
                    applicationService.GetService<IPrintingService>().PreView(EPrintSubject.PartsList);
                }
            }
        }
    }
}
