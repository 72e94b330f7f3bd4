/*
 * Places Docking.xml directly in the user's roaming application data folder and rebuilds the path
 * on every read.
 */
using System;
using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    internal class AppDataConfigFileProvider : IConfigFilePathProvider
    {
        public AppDataConfigFileProvider()
        {
        }

        public string ConfigFilePath => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Docking.xml");
    }
}
