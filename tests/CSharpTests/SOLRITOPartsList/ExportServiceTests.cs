/*
 * Checks the parts list's Excel export end to end. One position goes into the emptied project
 * tree, and the wizard view model is finished with the Excel export result. The export service
 * then writes the list to a fresh temp path, and ExcelDataReader reads the workbook back so the
 * Positions and Summary sheets can be compared as pipe-joined rows.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using ExcelDataReader;
using HdbZ.Project;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using Xunit;

namespace SOLRITO.PartsList.Tests
{
    public class ExportServiceTests
    {
        [Fact]
        public void ThePartsListIsExportedToAnExcelFileWithItsLinesAndTotals()
        {
            var data = (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;
            data.Clear();
            var position = new HDBPosition { Text = "P1" };
            position.Common.Count = 3;
            // Two identical markings make CombinationsPerPosition 2, so with the count of 3 the
            // expected total is 2 · 3 = 6.
            position.CAD.HdbZPositions = new[] { "HDB-Z A", "HDB-Z A" }.Select(e => ProductFactory.CreateHdbZPosition(new Vector2D(0, 0), 0, e)).ToList();
            data.RootComponent.List.Add(position);
            // The parts list as the wizard leaves it with its Excel button.
            var manager = (IPartsListManager)ApplicationServices.GetInstance().GetService(typeof(IPartsListManager));
            ((System.Collections.IList)manager.GetType().GetProperty("Positions").GetValue(manager)).Clear();
            var wizardType = manager.GetType().Assembly.GetType("SOLRITO.PartsList.ViewModel.PartsListWizardViewModel");
            // The wizard is created by reflection with a null parameter, and its Finish with
            // ExcelExport fills the manager that the exporter is asked for below.
            wizardType.GetMethod("Finish").Invoke(Activator.CreateInstance(wizardType, new object[] { null }), new object[] { SOLRITO.OrderList.EWizardResult.ExcelExport });

            var service = (IExportService)ApplicationServices.GetInstance().GetService(typeof(IExportService));
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            // A plain text file already sits at the path, so the workbook can only be read back if
            // the export replaces it.
            File.WriteAllText(file, "an older file the save dialog may replace");
            service.GetExporter(manager).ExportTo(file);

            DataSet book;
            using (var stream = File.OpenRead(file))
            using (var reader = ExcelReaderFactory.CreateReader(stream))
                book = reader.AsDataSet();
            // Each sheet row becomes one string, so the header row and the single position line
            // compare as plain text.
            var lines = book.Tables["Positions"].Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).ToArray();
            Assert.Equal(new[] { "No|Position|PositionCount|CombinationsPerPosition|Description|CombinationsPerPositionTotal", "1|P1|3|2|HDB-Z A|6" }, lines);
            Assert.Equal("1|HDB-Z A|6", string.Join("|", book.Tables["Summary"].Rows[1].ItemArray));
            // A position is not something the service exports, so it hands out no exporter for it.
            Assert.Null(service.GetExporter(position));
        }
    }
}
