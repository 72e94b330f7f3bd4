using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Xml;
using SellaVia;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.Options.Tests
{
    public class OptionsServiceTests
    {
        /// <summary>
        /// Fetched anew on each use from the process-wide instance, so every test sees the same
        /// options.
        /// </summary>
        private static IOptionsService Options => (IOptionsService)ApplicationServices.GetInstance().GetService(typeof(IOptionsService));

        /// <summary>
        /// The project data root, saved and loaded by the LimitZoneC1_0d tests.
        /// </summary>
        private static HdbData Data => (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;

        [Fact]
        public void AnOptionSetThroughTheServiceIsAnnouncedAndWrittenIntoTheProjectOptions()
        {
            // An option object whose Value is set through the service rather than directly.
            var option = Options.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600;
            var events = new List<string>();
            PropertyChangedEventHandler handler = (s, e) => events.Add(e.PropertyName);
            Options.PropertyChanged += handler;

            // One SetValue raises exactly one event, its name ending in ".Value".
            Options.SetValue(option, true);
            Options.PropertyChanged -= handler;
            // A new ProgramOptions writes the service's current values, so the XML must show True.
            string xml = new ProgramOptions().GetXML();
            // Reset at once, so the shared service leaves the test unchanged.
            Options.SetValue(option, false);

            // The event name is the full path from the service down to the option's Value.
            Assert.Equal(new[] { "OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value" }, events);
            Assert.Contains("<CalculationMinimumBarlengthsAccordingBooklet600 value=\"True\"/>", xml);
        }

        [Fact]
        public void OptionsSetThroughTheServiceAreReadBackByTheServiceOfTheNextSession()
        {
            // A fresh config file per run, loaded under the "Default" section before the values
            // are set.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".cfg");
            Setting.Load(file, "Default");
            Options.SetValue(Options.ProgramStartType, ProgramStartType.LASTSETTINGS);
            Options.SetValue(Options.Options2D.ColumnColorOption, Color.FromArgb(10, 20, 30));
            // Save writes the loaded file, the one the next Load reads.
            Setting.Save();

            // Loaded again before the new runtime is made, so that runtime starts from the saved
            // values.
            Setting.Load(file, "Default");
            using (var next = ApplicationServices.GetInstance().CreateNewRuntime())
            {
                var options = (IOptionsService)next.GetService(typeof(IOptionsService));
                // Changing the old runtime after the new one exists must not reach it.
                Options.SetValue(Options.ProgramStartType, ProgramStartType.STANDARD);
                Options.SetValue(Options.Options2D.ColumnColorOption, Color.Gray);

                // The new runtime still holds the saved start type and colour.
                Assert.Equal(ProgramStartType.LASTSETTINGS, options.ProgramStartType.Value);
                Assert.Equal(Color.FromArgb(10, 20, 30), options.Options2D.ColumnColorOption.Value);
            }
        }

        [Fact]
        public void AProjectWithLimitZoneC1_0dOffIsReopenedWithItOffAndWithoutConversion()
        {
            var limit = Options.OptionsCalculation.LimitZoneC1_0d;
            Options.SetValue(limit, false);
            // An empty project, so the file holds essentially the header and program options.
            Data.Clear();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".hdb");
            Data.Save(file);
            // Turned back on before loading, so a false value afterwards can only come from the
            // file.
            Options.SetValue(limit, true);

            var doc = new XmlDocument();
            doc.Load(file);
            Assert.Equal("11.41.0.2", doc.SelectSingleNode("DOCUMENT/HEADER/Version/@HDB").Value);
            // No converter is found for this version, so loading reads the options as written.
            Assert.Null(Data.GetFileConverter(doc));

            Data.Load(file);
            // The stored False is applied on load.
            Assert.False(limit.Value);
            // Restored so the shared option is true again for other tests.
            Options.SetValue(limit, true);
        }

        [Fact]
        public void AFileOlderThan11_41IsReadWithTheLimit()
        {
            var limit = Options.OptionsCalculation.LimitZoneC1_0d;
            Options.SetValue(limit, false);
            var doc = new XmlDocument();
            doc.LoadXml("<DOCUMENT><HEADER><Version HDB=\"11.40.0.0\"/></HEADER><ProgramOptions><LimitZoneC1_0d value=\"False\"/></ProgramOptions></DOCUMENT>");

            new ProgramOptions().ReadXML(doc);

            // The stored False is not applied: an older file leaves the limit on.
            Assert.True(limit.Value);
        }
    }
}
