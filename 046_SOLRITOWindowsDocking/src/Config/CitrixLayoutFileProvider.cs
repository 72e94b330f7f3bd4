/*
 * Chooses the folder for Layout.xml once, at construction. If a config file of the given name sits
 * beside the executing assembly and deserializes to an object, its Path_ConfigFileUser value is
 * used with environment variables expanded. Otherwise the local application data folder is used.
 */
using Citrix_TerminalServer_Config;
using System;
using System.IO;
using System.Reflection;

namespace SOLRITO.Windows.Docking.Config
{
    internal class CitrixLayoutFileProvider : IConfigFilePathProvider
    {
        private string citrixPath;

        public CitrixLayoutFileProvider()
        {
            var fileName = "Dalnono_config.cfg";
            // The folder of the executing assembly is taken from its file location, so the config
            // file is looked for next to this assembly.
            var assemblyFolder = new FileInfo(Assembly.GetExecutingAssembly().Location).DirectoryName;
            var CFGpath = string.Empty;
            // prüfen ob vorhanden
            if (File.Exists(Path.Combine(assemblyFolder, fileName)))
            {
                CFGpath = Path.Combine(assemblyFolder, fileName);
                // CFG einlesen und entscheidung fällen
                var cfg = cXML_Serializer.XMLDeSerialize<cConfigData>(CFGpath);

                if (cfg == null)
                {
                    citrixPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                }
                else
                {
                    // For example, a value of %USERPROFILE%\Layouts expands to the user's profile
                    // folder plus Layouts, and ConfigFilePath then ends in Layouts\Layout.xml.
                    citrixPath = Environment.ExpandEnvironmentVariables(cfg.Path_ConfigFileUser);
                }
            }
            else
            {
                citrixPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            }
        }

        public string ConfigFilePath => Path.Combine(citrixPath, "Layout.xml");
    }
}
