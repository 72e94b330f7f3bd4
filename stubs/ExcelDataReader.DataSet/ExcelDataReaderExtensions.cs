// Stand-in for ExcelDataReader.DataSet: AsDataSet() fills a DataSet from the real ExcelDataReader.
using System.Data;

namespace ExcelDataReader
{
    public static class ExcelDataReaderExtensions
    {
        /// <summary>
        /// One table per sheet, named after it, with its visible state in ExtendedProperties["visiblestate"];
        /// columns Column0..n of type object, no header row; empty rows are kept only where a filled row follows.
        /// </summary>
        public static DataSet AsDataSet(this IExcelDataReader self)
        {
            self.Reset();
            var result = new DataSet();
            do
            {
                result.Tables.Add(AsDataTable(self));
            } while (self.NextResult());
            result.AcceptChanges();
            self.Reset();
            return result;
        }

        private static DataTable AsDataTable(IExcelDataReader self)
        {
            var table = new DataTable { TableName = self.Name };
            table.ExtendedProperties.Add("visiblestate", self.VisibleState);
            bool first = true;
            int emptyRows = 0;
            while (self.Read())
            {
                if (first)
                {
                    for (int i = 0; i < self.FieldCount; i++)
                        table.Columns.Add(new DataColumn("Column" + i, typeof(object)));
                    table.BeginLoadData();
                    first = false;
                }
                if (IsEmptyRow(self))
                {
                    emptyRows++;
                    continue;
                }
                for (; emptyRows > 0; emptyRows--)
                    table.Rows.Add(table.NewRow());
                var row = table.NewRow();
                for (int i = 0; i < table.Columns.Count; i++)
                    row[i] = self.GetValue(i) ?? System.DBNull.Value;
                table.Rows.Add(row);
            }
            table.EndLoadData();
            return table;
        }

        private static bool IsEmptyRow(IExcelDataReader self)
        {
            for (int i = 0; i < self.FieldCount; i++)
                if (self.GetValue(i) != null)
                    return false;
            return true;
        }
    }
}
