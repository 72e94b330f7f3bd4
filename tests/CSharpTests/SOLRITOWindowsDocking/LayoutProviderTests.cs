using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Citrix_TerminalServer_Config;
using SOLRITO.Windows.Docking.Config;
using Xunit;

namespace SOLRITO.Windows.Docking.Tests
{
    // The dock itself is WPF (Mono lacks it): the tests follow the layouts the docking service
    // loads and resets to, and the layout file it saves to on a terminal server.
    public class LayoutProviderTests
    {
        // The built-in layouts that Init falls back to and that ResetLayout loads name every pane
        // whose content and header the service sets, none of them hidden.
        [Fact]
        public void BuiltInLayoutsShowEveryPaneOfTheHost()
        {
            foreach (ILayoutStreamProvider provider in new ILayoutStreamProvider[] { new DefaultLayoutResourceStreamProvider(), new MbLayoutResourceStreamProvider() })
            {
                using (Stream stream = provider.LayoutStream)
                {
                    var panes = XElement.Load(stream).Descendants("RadPane").ToList();
                    Assert.Equal(new[] { "PROJECTEXPLORER", "INPUT", "VIEW2D", "VIEW3D", "VIEWRESULTS", "INFOAREAVALIDATION", "INFOAREARESULTS" },
                        panes.Select(p => (string)p.Attribute("SerializationTag")));
                    Assert.All(panes, p => Assert.False((bool)p.Attribute("IsHidden")));
                }
            }
        }

        // On a terminal server the layout lies in the user folder of the Citrix configuration
        // beside the program, its variables expanded; without that file, in the local application
        // data.
        [Fact]
        public void CitrixLayoutLiesInTheConfiguredUserFolder()
        {
            string config = Path.Combine(Path.GetDirectoryName(typeof(CitrixLayoutFileProvider).Assembly.Location), "Dalnono_config.cfg");
            Environment.SetEnvironmentVariable("HDB_TEST_USER", "anna");
            cXML_Serializer.XMLSerialize(new cConfigData { Path_ConfigFileUser = Path.Combine(Path.GetTempPath(), "%HDB_TEST_USER%") }, config);
            try
            {
                Assert.Equal(Path.Combine(Path.GetTempPath(), "anna", "Layout.xml"), new CitrixLayoutFileProvider().ConfigFilePath);
            }
            finally
            {
                File.Delete(config);
            }

            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Layout.xml"), new CitrixLayoutFileProvider().ConfigFilePath);
        }
    }
}
