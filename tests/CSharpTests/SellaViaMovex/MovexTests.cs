/*
 * Checks how Movex positions and their items are written as XML, that GetMovex hands out one
 * shared instance, and that saving a project file embeds that XML. Both tests clear the shared
 * instance first, because its contents would otherwise carry over between tests.
 */
using System;
using System.IO;
using SellaVia.Movex;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SellaVia.Movex.Tests
{
    public class MovexTests
    {
        [Fact]
        public void GetXmlWritesPositionsWithNumberedItemsAndCleanedMarking()
        {
            IMovex movex = MovexFactory.GetMovex();
            movex.Clear();
            // Angle brackets, ampersand and quotes are dropped from the marking, so this text
            // becomes "Pos 1  A", with two spaces where the ampersand stood.
            IMovexPosition position = MovexFactory.GetNewMovexPosition("Pos <1> & \"A\"");
            IMovexItem rail = MovexFactory.GetNewMovexItem("HDB 10/2-215", "4711", 12);
            rail.AppendProperties.Add("Barcode", "X1");
            position.Items.Add(rail);
            position.Items.Add(MovexFactory.GetNewMovexItem("HDB 12/3-305", "4712", 4));
            movex.Positions.Add(position);

            Assert.Same(movex, MovexFactory.GetMovex());
            // Items are numbered Item1, Item2 in the order added; each writes the article number,
            // designation and count, then any AppendProperties such as Barcode.
            Assert.Equal("<MOVEX_CONFIG><POSITION><Position value=\"Pos 1  A\"/>"
                + "<Item1><ArtNum value=\"4711\" /><Bezeichnung value=\"HDB 10/2-215\" /><Stueck value=\"12\" /><Barcode value=\"X1\" /></Item1>"
                + "<Item2><ArtNum value=\"4712\" /><Bezeichnung value=\"HDB 12/3-305\" /><Stueck value=\"4\" /></Item2>"
                + "</POSITION></MOVEX_CONFIG>", movex.GetXML());

            movex.Clear();
            Assert.Equal("<MOVEX_CONFIG></MOVEX_CONFIG>", movex.GetXML());
        }

        [Fact]
        public void ArticleXmlIsWrittenIntoTheSavedProjectFile()
        {
            // Loads the services of the Movex assembly so the IMovexService lookup finds the
            // instance GetMovex returns.
            ApplicationServices.GetInstance().LoadServices(new[] { typeof(MovexFactory).Assembly });
            var service = (IMovexService)ApplicationServices.GetInstance().GetService(typeof(IMovexService));
            IMovex movex = MovexFactory.GetMovex();
            movex.Clear();
            IMovexPosition position = MovexFactory.GetNewMovexPosition("P1");
            position.Items.Add(MovexFactory.GetNewMovexItem("HDB 10/2-215", "4711", 2));
            movex.Positions.Add(position);

            // A new GUID per run gives a file name no other run uses; the finally block deletes
            // the file and clears the shared list again.
            string fileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".HDB");
            try
            {
                var data = new ViewController().Root;
                data.AddElement(new HDBPosition { Text = "1" });
                data.Save(fileName);
                Assert.Same(movex, service);
                Assert.Contains(movex.GetXML(), File.ReadAllText(fileName));
            }
            finally
            {
                File.Delete(fileName);
                movex.Clear();
            }
        }
    }
}
