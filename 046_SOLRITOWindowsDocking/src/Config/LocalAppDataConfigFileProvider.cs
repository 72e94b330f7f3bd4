/*
 * Places Layout.xml in a fixed subfolder of the user's local application data folder and rebuilds
 * the path on every read.
 */
using System;
using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    internal class LocalAppDataConfigFileProvider : IConfigFilePathProvider
    {
        public LocalAppDataConfigFileProvider()
        {
        }

        public string ConfigFilePath => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "HDB", "Layout.xml");
    }
}
