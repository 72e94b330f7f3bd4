using System.Collections.Generic;
using System.Linq;
using MiniExcelLibs;
using SOLRITO.Contracts;

namespace SOLRITO.PartsList.Services
{
    /// <summary>
    /// The Excel export: for the parts list manager its parts list, the lines per position on
    /// one sheet and the totals over the positions on another.
    /// </summary>
    [Service]
    internal class ExportService : IExportService
    {
        /// <summary>Null for any other object, or while the manager has no parts list.</summary>
        public IExporter GetExporter(object obj)
        {
            IPartsLists partsList = (obj as IPartsListManager)?.PartsListy;
            return partsList == null ? null : new PartsListExporter(partsList);
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }

        private class PartsListExporter : IExporter
        {
            private readonly IPartsLists partsList;

            public PartsListExporter(IPartsLists partsList)
            {
                this.partsList = partsList;
            }

            /// <summary>Writes an .xlsx file; an existing file (the save dialog asked) is replaced.</summary>
            public void ExportTo(string fileName)
            {
                var sheets = new Dictionary<string, object>
                {
                    ["Positions"] = partsList.PartsListSinglePositionsList.Select(l => new { l.No, l.Position, l.PositionCount, l.CombinationsPerPosition, l.Description, l.CombinationsPerPositionTotal }).ToList(),
                    ["Summary"] = partsList.PartsListSumOfPositionsList.Select(l => new { l.No, l.Description, l.CombinationsSumTotal }).ToList(),
                };
                MiniExcel.SaveAs(fileName, sheets, overwriteFile: true);
            }
        }
    }
}
