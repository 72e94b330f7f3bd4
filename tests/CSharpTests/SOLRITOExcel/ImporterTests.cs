/*
 * Drives Importer.Load with .xlsx workbooks written by the test itself and reads the result from
 * the singleton data root. Each sheet carries the shared settings in column D of rows 3 to 9 and
 * one position per row from row 14. Load returns true and builds one top-level component per
 * sheet; the sheet named "Internal" yields none. A text cell where a number is expected throws an
 * Exception that names the sheet and cell, wraps the FormatException and leaves the root empty.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Excel;
using SOLRITO.Project;
using SellaVia.Data;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.Excel.Tests
{
    public class ImporterTests
    {
        /// <summary>
        /// The root is shared by every test in the process, and each assertion reads what the
        /// latest Load left there.
        /// </summary>
        private static HdbData Root => (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;

        [Fact]
        public void LoadReadsEachVisibleSheetIntoAComponentOfPositions()
        {
            // Row index 13 is sheet row 14; cell index 1 (B) holds the name, 2 (C) the count, 3
            // (D) the unit case, and 25 and 26 (Z, AA) hold VEd and the load increase.
            var sheet = Settings();
            // P1: unit case 1, ratio given. P2: unit case 8 with a blank (automatic influence), ratio blank so the areas count.
            sheet[13] = new object[] { null, "P1", 2, 1, 30, 40, null, null, null, 25, 20, 3, 3.5, "C30/37", 1.2, null, null, null, null, null, null, null, null, null, null, 500, 10 };
            // P2 leaves F and O blank but fills the areas in P and Q, 20 and 10.
            sheet[14] = new object[] { null, "P2", 1, 8, 35, null, null, null, null, 30, 25, 3, 3, "C35/45", null, 20, 10, null, null, null, null, null, null, null, null, 700, 15 };
            var hidden = Settings();
            hidden[13] = sheet[13];
            // "Internal" and "Level 2" share the settings and a copy of P1's row, so only the
            // sheet name differs between them.
            string file = WriteXlsx(("Level 1", sheet), ("Internal", hidden), ("Level 2", hidden));

            // Load takes the workbook's path and reports success with true.
            Assert.True(new Importer().Load(file));

            // Each sheet is a component at the top level, not inside the one before.
            Assert.Equal(new[] { "Level 1", "Level 2" }, Root.RootComponent.List.Select(e => e.Text));
            // "Level 2" holds its own single P1, which shows sheets are imported side by side,
            // while "Internal" produced no component at all.
            Assert.Equal("P1", Assert.Single(((StructureComponent)Root.RootComponent.List[1]).List).Text);
            // The positions keep the row order of the sheet.
            var component = (StructureComponent)Root.RootComponent.List[0];
            var p1 = (HDBPosition)component.List[0];
            var p2 = (HDBPosition)component.List[1];
            Assert.Equal(new[] { "P1", "P2" }, new[] { p1.Text, p2.Text });
            // Column C, 2, becomes the position count.
            Assert.Equal(2, p1.Common.Count);
            // The settings block is read as text: "ETAFR" as the design code, "Filigree slab" as
            // the prefabricated slab type, "HDB complete" as the element type, "Bottom" as the
            // DOWN site.
            Assert.Equal("ETAFR", p1.Common.DesignCode);
            Assert.Equal(SlabTyp.PrefabricatedSlab, p1.Geometry.Slab.SlabType);
            Assert.Equal(HDBArt.HDBcomplete, p2.Arrangement.Art);
            Assert.Equal(EElementPlacing.DOWN, p2.Arrangement.Combinations.Site);
            // Columns E and F hold centimetres: 40 becomes a = 400 mm and 30 becomes 300 mm.
            Assert.Equal(400, p1.Geometry.Column.get_a(Linear.mm), 6);
            Assert.Equal(300, p1.Geometry.Column[Linear.mm], 6);
            // Column M, 3.5, gives the lower cover of 35 mm.
            Assert.Equal(35, p1.Geometry.Slab.Cu[Linear.mm], 6);
            // A ratio in column O gives a rhoSimple provider holding that ratio, 1.2.
            Assert.Equal(1.2, ((rhoSimple)p1.Geometry.Slab.RhoProvider).Rho, 6);
            // Z gives VEd = 500 kN and AA gives 10 percent load increase.
            Assert.Equal(500, p1.Loads.StaticLoad.get_VEd(Pointload.kN), 6);
            Assert.Equal(10, p1.Loads.StaticLoad.LoadIncreasePercent, 6);
            Assert.Equal(50, p1.Geometry.Column.get_PenetrationDepth(Linear.mm), 6);

            // The blank F cell of P2 turns on the automatic influence.
            Assert.True(p2.Geometry.Column.IsAutoInfluence);
            // With O blank, the input option switches to reinforcement areas.
            Assert.Equal(EInputOptionsReinforcement.Area, p2.Geometry.Slab.ReinforcementInputOptionIndex);
            // as 2000 and 1000 mm²/m at d = 250 mm: 0.8 % and 0.4 %, mean sqrt(0.32).
            Assert.Equal(0.566, p2.Geometry.Slab.RhoProvider.GetRoh(), 6);

            // The other element-type keywords.
            foreach (var (type, art) in new[] { ("HDB 2-/3- elements", HDBArt.HDB2er3er), ("Halfenpilz", HDBArt.Halfenpilz) })
            {
                // Each element-type keyword gets its own one-sheet workbook with P1's row, and
                // List[0] is read right after its Load.
                var other = Settings(type);
                other[13] = sheet[13];
                Assert.True(new Importer().Load(WriteXlsx(("Level 1", other))));
                // Only the third setting differs, so the arrangement alone shows how the keyword
                // was read.
                Assert.Equal(art, ((HDBPosition)((StructureComponent)Root.RootComponent.List[0]).List[0]).Arrangement.Art);
            }
        }

        [Fact]
        public void TextInANumberCellNamesTheCell()
        {
            var sheet = Settings();
            // Index 9 is column J, and row index 13 is row 14, which gives the cell name J14
            // expected below.
            sheet[13] = new object[] { null, "P1", 1, 1, 30, 40, null, null, null, "thick", 20 };
            string file = WriteXlsx(("Level 1", sheet));

            // Assert.Throws matches the exact type, so Load must throw a plain Exception rather
            // than a subclass.
            var error = Assert.Throws<Exception>(() => new Importer().Load(file));

            // The message combines the sheet name and the cell reference.
            Assert.StartsWith("The following error occurred while reading the table: Level 1 - Cell J14 ", error.Message);
            Assert.IsType<FormatException>(error.InnerException);
            // A failed load leaves no partial component behind.
            Assert.Empty(Root.RootComponent.List);
        }

        private static object[][] Settings(string type = "HDB complete")
        {
            // Fifteen rows leave indices 0 to 1 and 9 to 14 null, which WriteXlsx skips; tests
            // fill index 13 and above with positions.
            var rows = new object[15][];
            // The order fixes which setting lands in which row, from design code in row 3 to "5"
            // in row 9; the tests check only the first four.
            string[] settings = { "ETAFR", "Filigree slab", type, "Bottom", "Standard", "Anchor", "5" };
            // Each setting lands in column D (index 3) of sheet rows 3 to 9.
            for (int i = 0; i < settings.Length; i++)
                rows[2 + i] = new object[] { null, null, null, settings[i] };
            return rows;
        }

        /// <summary>A minimal .xlsx: one worksheet per sheet with inline strings and numbers.</summary>
        private static string WriteXlsx(params (string Name, object[][] Rows)[] sheets)
        {
            // A unique name per call, so workbooks from different tests never collide.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            // The SpreadsheetML and relationship namespaces, reused for the workbook, sheets and
            // their relationships.
            const string main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
            const string rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
            // An .xlsx is a zip package, and the archive is written out when this block disposes
            // it.
            using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                // Writes one zip entry as UTF-8 without a byte order mark.
                void Add(string name, string text)
                {
                    using (var writer = new StreamWriter(zip.CreateEntry(name).Open(), new UTF8Encoding(false)))
                        writer.Write(text);
                }
                // The content types declare the relationship parts, plain XML parts and the
                // workbook as the main spreadsheet part.
                Add("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/></Types>");
                Add("_rels/.rels", $"<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"{rel}/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
                // Workbook and relationship lists grow while sheets are written: sheet s gets
                // sheetId and rId s + 1, pointing at worksheets/sheet{s + 1}.xml relative to xl/.
                var workbook = new StringBuilder($"<workbook xmlns=\"{main}\" xmlns:r=\"{rel}\"><sheets>");
                var rels = new StringBuilder("<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\">");
                for (int s = 0; s < sheets.Length; s++)
                {
                    // The sheet name written here is what Importer reports, for example "Level 1"
                    // in the error message.
                    workbook.Append($"<sheet name=\"{sheets[s].Name}\" sheetId=\"{s + 1}\" r:id=\"rId{s + 1}\"/>");
                    rels.Append($"<Relationship Id=\"rId{s + 1}\" Type=\"{rel}/worksheet\" Target=\"worksheets/sheet{s + 1}.xml\"/>");
                    var data = new StringBuilder($"<worksheet xmlns=\"{main}\"><sheetData>");
                    for (int r = 0; r < sheets[s].Rows.Length; r++)
                    {
                        var cells = sheets[s].Rows[r];
                        // Null rows are left out, and the r attribute keeps the row numbers of
                        // those written correct.
                        if (cells == null) continue;
                        data.Append($"<row r=\"{r + 1}\">");
                        for (int c = 0; c < cells.Length; c++)
                        {
                            // Builds the cell name: c = 26 gives 'A' + 0 and 'A' + 0, "AA", so
                            // with r = 13 the cell is AA14; below 26 only one letter is used.
                            string reference = (c >= 26 ? ((char)('A' + c / 26 - 1)).ToString() : "") + (char)('A' + c % 26) + (r + 1);
                            // Strings go in as inline strings, numbers with the invariant culture
                            // so that 3.5 is written with a point.
                            if (cells[c] is string text)
                                data.Append($"<c r=\"{reference}\" t=\"inlineStr\"><is><t>{text}</t></is></c>");
                            else if (cells[c] != null)
                                data.Append($"<c r=\"{reference}\"><v>{Convert.ToString(cells[c], System.Globalization.CultureInfo.InvariantCulture)}</v></c>");
                        }
                        // Cells that are null are simply left out of the row.
                        data.Append("</row>");
                    }
                    // Each worksheet is added to the archive as soon as its rows are written.
                    Add($"xl/worksheets/sheet{s + 1}.xml", data.Append("</sheetData></worksheet>").ToString());
                }
                Add("xl/workbook.xml", workbook.Append("</sheets></workbook>").ToString());
                Add("xl/_rels/workbook.xml.rels", rels.Append("</Relationships>").ToString());
            }
            return file;
        }
    }
}
