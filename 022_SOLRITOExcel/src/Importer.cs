/*
 * Reads an Excel Open XML workbook and rebuilds the application's root HdbData from it, one
 * StructureComponent per visible sheet, named after the sheet. Each sheet row from zero-based
 * index 13 on becomes an HDBPosition: ReadRow reads the row's own columns and hands the column
 * geometry to one ReadColum_Case reader chosen by the row's unit case. LoadTable then adds the
 * sheet-wide settings from fixed cells D3 to D9. The currentRow and currentColumn fields are
 * shared by all these readers and track the cell being read, so a failure can be rethrown with the
 * sheet name and a spreadsheet cell name built by GetCellName.
 */
using ExcelDataReader;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Excel.Properties;
using SOLRITO.Project;
using SellaVia.Data;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;

namespace SOLRITO.Excel
{
    public class Importer
    {
        /// <summary>
        /// Zero-based index of the first data column (B); every column position in ReadRow and the
        /// case readers is an offset from it.
        /// </summary>
        private int startColumnIndex = 1;
        /// <summary>
        /// Zero-based column of the cell being read; -1 means not yet known, which lets ReadRow
        /// fill it in only when no case reader has.
        /// </summary>
        int currentColumn = -1;
        /// <summary>
        /// Zero-based row of the cell being read, used together with currentColumn for the error
        /// message.
        /// </summary>
        int currentRow = -1;
        public Importer()
        {
        }
        /// <summary>
        /// The root is cleared before the file check, so a missing file leaves an empty model and
        /// still returns true; read or parse failures are rethrown.
        /// </summary>
        public bool Load(string fileName)
        {
           
            HdbData hDB = ApplicationServices.getSingletonService<IDataElementService>().Root as HdbData;
            hDB.Clear();
            currentColumn = -1;
            
            if (File.Exists(fileName))
            {
                try
                {
                    // Events stay off while all sheets are added; the finally block turns them
                    // back on and calls Update once, whether or not loading succeeded.
                    hDB.AllowingSendEvents = false;
                    using (FileStream fileStream = File.Open(fileName, FileMode.Open, FileAccess.Read))
                    {
                        var reader = ExcelDataReader.ExcelReaderFactory.CreateOpenXmlReader(fileStream);
                        // AsDataSet loads every sheet into memory, so the reader can be closed
                        // before any table is processed.
                        var set = reader.AsDataSet();
                        reader.Close();
                        for(int i = 0; i < set.Tables.Count; ++i)
                        {
                            LoadTable(set.Tables[i], hDB);
                        }
                        

                    }
                }
                catch
                {
                    // Before the exception propagates, the view controller is given an empty
                    // HDBPosition as its model if it has none; the bare throw keeps the original
                    // stack trace.
                    if (ApplicationServices.getSingletonService<IViewController>().Model == null)
                        ApplicationServices.getSingletonService<IViewController>().Model = new HDBPosition() as SellaVia.Common.IModel;
                    throw;
                }
                finally
                {
                    hDB.AllowingSendEvents = true;
                    hDB.Update();
                }
            }

            return true; 
        }

        private void LoadTable(DataTable table, HdbData data)
        {
 
            // Zero-based, so data starts at spreadsheet row 14; the rows above hold the header and
            // the settings cells read below.
            int startRow = 13;
            var component = new SellaVia.Data.StructureComponent();
            component.Text = table.TableName;
            // A sheet named "Internal" or marked hidden is skipped entirely, and its component is
            // never added; a visible sheet with no data rows still adds an empty component.
            if (table.TableName == "Internal" || (table.ExtendedProperties["visiblestate"] != null && table.ExtendedProperties["visiblestate"].ToString() == "hidden"))
                return;
            for (int r = startRow; r < table.Rows.Count; ++r)
            {
                 
                try
                {
                    // Reset so that ReadRow's catch records its own column unless a case reader
                    // has already recorded the failing one.
                    currentColumn = -1;
                    currentRow = r;
                    var row = ReadRow(table.Rows[r]);
                    
                    // The settings sit in column D (index 3), rows D3 to D9, read one after
                    // another; currentRow moves with each read so an error names the right cell.
                    // GetSlabTyp and GetHDBArt read D4 and D5 themselves, which matches currentRow
                    // at those two steps.
                    currentColumn = 3;
                    currentRow = 2;

                    row.Common.DesignCode = table.Rows[currentRow][currentColumn].ToString();
                    ++currentRow;
                    row.Geometry.Slab.SlabType = GetSlabTyp(table);
                    ++currentRow;
                    row.Arrangement.Art = GetHDBArt(table);
                    ++currentRow;
                    // Any text containing "Bottom" places elements DOWN; everything else,
                    // including an empty cell, gives UP.
                    row.Arrangement.Combinations.Site = table.Rows[currentRow][currentColumn].ToString().Contains("Bottom") ? EElementPlacing.DOWN : EElementPlacing.UP;
                    ++currentRow;
                    row.Arrangement.Combinations.ElementsArrangement = table.Rows[currentRow][currentColumn].ToString();
                    ++currentRow; 
                    row.Arrangement.AnchorChoice = table.Rows[currentRow][currentColumn].ToString();
                    ++currentRow;

                    // D9 holds the penetration depth in centimetres; an empty cell gives 0.
                    row.Geometry.Column.set_PenetrationDepth(Linear.cm, table.Rows[currentRow][currentColumn].ToDouble());

                    if (row != null)
                        component.List.Add(row);
                }
                catch (Exception ex)
                {
                    // Any failure in the row, including one from a settings cell, is rethrown with
                    // the sheet name, cell name and message, and the original exception is kept as
                    // the inner one.
                    string cell = GetCellName(currentRow, currentColumn);
                    throw new Exception(String.Format(Resources.TheFollowingErrorOccurredWhileReadingTheCell, table.TableName,  cell, ex.Message),ex);
                }
                
            }

            data.AddElement(component, false);

        }

        /// <summary>
        /// Row layout as offsets from startColumnIndex: name +0, count +1, unit case +2, column
        /// geometry +3 to +7 depending on case, slab +8 to +12, reinforcement +13 to +23, loads +24
        /// and +25.
        /// </summary>
        private HDBPosition ReadRow(DataRow row)
        {
            int upTo = startColumnIndex;
            try
            {
                var position = new HDBPosition();
                // The load's perimeter option below follows the design code, so the sheet's code
                // (cell D3) is given first; LoadTable sets it again with the other settings.
                position.Common.DesignCode = row.Table.Rows[2][3].ToString();
                position.Text = row[upTo].ToString();
                position.Common.Count = row[++upTo].ToInt();
                position.Common.UnitCase = row[++upTo].ToInt();
                // Cases 1 and 10 share a reader; any other unit case leaves the column geometry at
                // its defaults.
                switch (position.Common.UnitCase)
                {
                    case 1:
                    case 10:
                        ReadColum_Case1(row, position);
                        break;
                    case 2:
                        ReadColum_Case2(row, position);
                        break;
                    case 3:
                        ReadColum_Case3(row, position);
                        break;
                    case 4:
                        ReadColum_Case4(row, position);
                        break;
                    case 5:
                        ReadColum_Case5(row, position);
                        break;
                    case 6:
                        ReadColum_Case6(row, position);
                        break;
                    case 7:
                        ReadColum_Case7(row, position);
                        break;
                    case 8:
                        ReadColum_Case8(row, position);
                        break;
                    case 9:
                        ReadColum_Case9(row, position);
                        break;
                }
                // Slab block starts at index 9 (J): h from J, dm from K, and DmY also from K
                // because upTo is not advanced, then Co from L, Cu from M and the concrete name
                // from N.
                upTo = startColumnIndex + 8;
                position.Geometry.Slab.h[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Slab.dm[Linear.cm] = row[++upTo].ToDouble();
                position.Geometry.Slab.DmY[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Slab.Co[Linear.cm] = row[++upTo].ToDouble();
                position.Geometry.Slab.Cu[Linear.cm] = row[++upTo].ToDouble();
                position.Geometry.Slab.Concrete = row[++upTo].ToString();

                // The first positive group wins: ratio at O (index 14), area at P/Q, bar count at
                // R to U, bar distance at V to Y. If none is positive, the input option is left
                // unchanged.
                upTo =  startColumnIndex + 13;
                if (row[upTo].ToDouble() > 0)
                {
                    position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio;
                    // The provider is fetched only after the input option is set; if it is not of
                    // the cast type, the as cast yields null.
                    var reinfprovider = position.Geometry.Slab.RhoProvider as rhoSimple;
                    reinfprovider.Rho = row[upTo].ToDouble();
                    reinfprovider.RhoY = row[upTo].ToDouble();
                }

                else if (row[++upTo].ToDouble() > 0)
                {
                    position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area;
                    var reinfprovider = position.Geometry.Slab.RhoProvider as reinfArea;
                    // The area provider is given the slab's dm and DmY in millimetres before the
                    // areas are set.
                    reinfprovider[Linear.mm] = position.Geometry.Slab.dm[Linear.mm];
                    reinfprovider.set_dmY(Linear.mm, position.Geometry.Slab.DmY[Linear.mm]);
                    reinfprovider.set_asX(Surface.cm2, row[upTo].ToDouble());
                    reinfprovider.set_asY(Surface.cm2, row[++upTo].ToDouble());
                }
                else if (row[upTo + 2].ToDouble() > 0)
                {
                    position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarCountAndDiameter;

                    var reinfprovider = position.Geometry.Slab.RhoProvider as BarCountAndDiameter;
                    reinfprovider[Linear.mm] = position.Geometry.Slab.dm[Linear.mm];
                    reinfprovider.set_dmY(Linear.mm, position.Geometry.Slab.DmY[Linear.mm]);


                    upTo += 2;
                    reinfprovider.BarCountX = row[upTo].ToInt();
                    reinfprovider.set_DiameterX(Linear.mm, row[++upTo].ToDouble());
                    reinfprovider.BarcountY = row[++upTo].ToInt();
                    reinfprovider.set_DiameterY(Linear.mm, row[++upTo].ToDouble());
                }
                else if (row[upTo+6].ToDouble() > 0)
                {
                    position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter;

                    var reinfprovider = position.Geometry.Slab.RhoProvider as BarDistanceAndDiameter;
                    reinfprovider[Linear.mm] = position.Geometry.Slab.dm[Linear.mm];
                    reinfprovider.set_dmY(Linear.mm, position.Geometry.Slab.DmY[Linear.mm]);

                    upTo += 6;
                    reinfprovider.set_BarDistanceX(Linear.cm, row[upTo].ToDouble());
                    reinfprovider.set_DiameterX(Linear.mm, row[++upTo].ToDouble());
                    reinfprovider.set_BarDistanceY(Linear.cm, row[++upTo].ToDouble());
                    reinfprovider.set_DiameterY(Linear.mm, row[++upTo].ToDouble());
                }

                // Loads start at index 25 (Z): VEd in kN from Z, and the load increase percentage
                // from AA.
                upTo = startColumnIndex + 24;
                position.Loads.StaticLoad.set_VEd(Pointload.kN, row[upTo].ToDouble());
                position.Loads.StaticLoad.CalcOptions.GetCalcOption<IPerimeterOption>().InnerOptions = 0;
                position.Loads.StaticLoad.LoadIncreasePercent = row[++upTo].ToDouble();

                return position;
            }
            catch (Exception ex)
            {
                // A case reader sets currentColumn before rethrowing, so only failures in
                // ReadRow's own reads record upTo here. For reads written as upTo + n, upTo points
                // to a column before the failing one.
                if (currentColumn < 0)
                {
                    currentColumn = upTo;
                }
                throw;
            }
        }

        /// <summary>
        /// Unit cases 1 and 10: column size from E (index 4) and a from F.
        /// </summary>
        private void ReadColum_Case1(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[++upTo].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// As case 1, plus e from H (upTo is 5 after ++, and 5 + 2 = 7).
        /// </summary>
        private void ReadColum_Case2(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[++upTo].ToDouble());
                position.Geometry.Column.set_e(Linear.cm, row[upTo + 2].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// As case 1, plus c from I (5 + 3 = 8).
        /// </summary>
        private void ReadColum_Case3(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[++upTo].ToDouble());
                position.Geometry.Column.set_c(Linear.cm, row[upTo + 3].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// As case 1, plus e from H and c from I.
        /// </summary>
        private void ReadColum_Case4(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[++upTo].ToDouble());
                position.Geometry.Column.set_e(Linear.cm, row[upTo + 2].ToDouble());
                position.Geometry.Column.set_c(Linear.cm, row[upTo + 3].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// Starts at G (index 6), and both the column size and a come from that one cell.
        /// </summary>
        private void ReadColum_Case5(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 5;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[upTo].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// As case 5, plus e from H.
        /// </summary>
        private void ReadColum_Case6(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 5;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[upTo].ToDouble());
                position.Geometry.Column.set_e(Linear.cm, row[++upTo].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// As case 5, plus e from H and c from I.
        /// </summary>
        private void ReadColum_Case7(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 5;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                position.Geometry.Column.set_a(Linear.cm, row[upTo].ToDouble());
                position.Geometry.Column.set_e(Linear.cm, row[++upTo].ToDouble());
                position.Geometry.Column.set_c(Linear.cm, row[++upTo].ToDouble());
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// Column size from E; a positive F sets a and turns automatic influence off, otherwise a
        /// is left as it was and influence is automatic.
        /// </summary>
        private void ReadColum_Case8(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                position.Geometry.Column[Linear.cm] = row[upTo].ToDouble();
                if (row[++upTo].ToDouble() > 0)
                {
                    position.Geometry.Column.set_a(Linear.cm, row[upTo].ToDouble());
                    position.Geometry.Column.IsAutoInfluence = false;
                }
                else
                {
                    position.Geometry.Column.IsAutoInfluence = true;
                }
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }
        /// <summary>
        /// Reverse order to case 8: a positive E sets a, otherwise influence is automatic, and the
        /// column size comes from F.
        /// </summary>
        private void ReadColum_Case9(DataRow row, HDBPosition position)
        {
            int upTo = startColumnIndex + 3;
            try
            {
                if (row[upTo].ToDouble() > 0)
                {
                    position.Geometry.Column.set_a(Linear.cm, row[upTo].ToDouble());
                    position.Geometry.Column.IsAutoInfluence = false;

                }
                else
                {
                    position.Geometry.Column.IsAutoInfluence = true;
                }

                position.Geometry.Column[Linear.cm] = row[++upTo].ToDouble();
            }
            catch (Exception ex)
            {
                currentColumn = upTo;
                throw;
            }
        }

        
        /// <summary>
        /// Reads D4 and returns the first case-sensitive substring match in the order shown; text
        /// with none of them gives CastInSituSlab.
        /// </summary>
        private SlabTyp GetSlabTyp(DataTable table)
        {
            string type = table.Rows[3][3].ToString();

            if (type.Contains("Filigree"))
                return SlabTyp.PrefabricatedSlab;

            if (type.Contains("Ground"))
                return SlabTyp.BottomPlate;
            if (type.Contains("Foot"))
                return SlabTyp.SingleFoundation;
            return SlabTyp.CastInSituSlab;
        }

        /// <summary>
        /// Reads D5 and returns the first case-sensitive match in the order shown; text with no
        /// match also gives HDB2er3er.
        /// </summary>
        private HDBArt GetHDBArt(DataTable table)
        {
            string type = table.Rows[4][3].ToString();

            if (type.Contains("2-/3-"))
                return HDBArt.HDB2er3er;

            if (type.Contains("complete"))
                return HDBArt.HDBcomplete;

            if (type.Contains("HDB-Z"))
                return HDBArt.HDBZ;

            if (type.Contains("Halfenpilz"))
                return HDBArt.Halfenpilz;

            return HDBArt.HDB2er3er;

        }


        /// <summary>
        /// Turns zero-based row and column indices into an A1-style name with at most two letters.
        /// Example: row 8, column 3 gives "D9"; column 27 gives 27 % 26 = 1 → "B" with prefix (1 −
        /// 1) % 26 → "A", so "AB".
        /// </summary>
        private string GetCellName(int row, int column)
        {
            string name = ((char)(column % 26 + 65)).ToString();
            var col = (int)Math.Truncate((double)column / 26);
            if (col > 0) 
            { 
                name = ((char)((col - 1) % 26 + 65)).ToString() + name;
            } 
            
            name +=  (row + 1).ToString();

            return name;
        }
    }
}
